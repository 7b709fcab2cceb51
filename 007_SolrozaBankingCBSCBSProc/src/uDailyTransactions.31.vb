' Posts system-generated GL vouchers for inward clearing returns, checks whether an account can
' bear a return charge, and records a pending charge. The voucher methods find GL account numbers
' from the city record of a branch, call InitTrn, fill the transaction fields held on this object
' and then insert them. Each voucher's outcome is reported through the NotifyEventMsg event. None
' of the four methods calls another; failures come back as False rather than as exceptions. The
' balance check reports through ByRef arguments and the mvarIsBalanceShort field.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports System.Math

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Posts a balanced pair of vouchers for one returned item: credit to the service-branch GL,
    ''' then debit to the clearing GL. Returns False when an insert fails or an error is raised.
    ''' </summary>
    Private Function GenerateIRGLEntries(ByVal pBranchId As Integer, _
                                         ByVal pTransAmt As Decimal, _
                                         ByVal pOpr As Integer, _
                                         ByVal pNodeId As Integer, _
                                         ByVal pTrnDate As Object, _
                                         ByVal pAgstAutoNo As Integer, _
                                         ByVal pAgstAcno As Double, _
                                         ByVal pScrollId As Integer) As Boolean
        Dim bolRetVal As Boolean
        Dim branchCity As New bCities
        Dim cityId As Short = 0
        Dim srvcAcno As Double = 0
        Dim clearAcno As Double = 0

        Try
            bolRetVal = True
            branchCity = New bCities
            ' The city is looked up from the branch code already on this object, before the next
            ' steps overwrite BranchCode with pBranchId.
            cityId = getBranchCityId(Me.BranchCode)
            If branchCity.GetRecord(cityId) Then
                clearAcno = branchCity.ClearingGLAc
                srvcAcno = branchCity.ServiceBrGLAc
            End If
            ' Both GL numbers must be positive. If the city record is not found, both stay 0: no
            ' voucher is posted and the method still returns True.
            If clearAcno > 0 And srvcAcno > 0 Then
                ' InitTrn runs once, so every field set for the credit voucher carries over to the
                ' debit voucher unless it is set again below.
                InitTrn()

                Me.AcNo = srvcAcno
                Me.BranchCode = pBranchId
                Me.Amount = pTransAmt
                Me.CrDr = EnumClass.TransactionNatureEnum.OpeningBalanceCredit
                Me.TrnType = 3
                Me.TrnDate = pTrnDate
                Me.ScrollID = pScrollId
                Me.Particulars = "IR Return GL Entry, Against Acno:" & pAgstAcno _
                            & " And Trans# " & pAgstAutoNo
                Me.Operator_Renamed = pOpr
                Me.Supervisor = pOpr
                Me.EntryNode = pNodeId
                Me.AuthorisationNode = pNodeId
                Me.AuthorisationTime = Now()
                Me.TrnProcessType = EnumClass.TransProcessEnum.CBS_CashBookTrans
                Me.SystemGenerated = 1
                Me.VoucherTakenFrom = EnumClass.ModuleTypesEnum.CBS_Transactions
                Me.VoucherType = EnumClass.VoucherTypesEnum.Basic
                If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                    ' Auto_Renamed holds the number of the voucher just inserted, which the
                    ' message reports next to the amount.
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0521"), _
                              Me.Auto_Renamed, pTransAmt))
                    ' Auto_Renamed is cleared before the second insert. Amount, branch, date,
                    ' scroll, operator and nodes stay as set for the credit, so both legs carry
                    ' the same amount.
                    Me.Auto_Renamed = 0
                    Me.AcNo = clearAcno
                    Me.CrDr = EnumClass.TransactionNatureEnum.OpeningBalanceDebit
                    Me.Particulars = "IR Return GL Entry, Against Acno:" & pAgstAcno _
                             & " And Trans# " & pAgstAutoNo
                    Me.AuthorisationTime = Now()
                    Me.TrnProcessType = EnumClass.TransProcessEnum.CBS_CashBookTrans
                    ' If this second insert fails, the credit leg has already been inserted. The
                    ' method then returns False but leaves that row in place.
                    If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0522"), _
                                Me.Auto_Renamed, pTransAmt))
                    Else
                        bolRetVal = False
                        RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0523"))
                    End If
                Else
                    bolRetVal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0524"))
                End If
            End If
        Catch ex As Exception
            ' Errors are swallowed and reported only through the False result; no message is
            ' raised.
            bolRetVal = False
        End Try
        Return bolRetVal
    End Function


    ''' <summary>
    ''' Posts a single uncleared-balance credit to the clearing return GL for the branch's city.
    ''' Returns False when the insert fails or an error is raised.
    ''' </summary>
    Private Function GenerateGLRevertClgEntry(ByVal pBranchId As Integer, _
             ByVal pTrnAmount As Decimal, _
              ByVal pTrnDate As Object, _
              ByVal pOpr As Integer, _
              ByVal pSpr As Integer, _
              ByVal pEntryNode As Integer, _
              ByVal pAuthoNode As Integer, _
              ByVal pCheqDate As Object, _
              ByVal pOrgTransNo As Integer, _
                              ByVal pScrollId As Integer, _
             ByVal pAgstAcno As Double, _
             Optional ByVal strOrgParticular As String = "") As Boolean
        Dim gfClgAcno As Double
        Dim glAcno As New bCities
        Dim bolRetVal As Boolean = True
        Dim glAcCityId As Short = 0

        Try
            ' Unlike the method above, the city is resolved from pBranchId.
            glAcCityId = getBranchCityId(pBranchId)
            If glAcCityId <> 0 Then
                ' A negative city id skips the lookup, so gfClgAcno stays 0 and nothing is posted.
                ' A zero id skips everything. In both cases the result is True.
                If glAcCityId > 0 Then
                    glAcno = New bCities
                    If glAcno.GetRecord(glAcCityId) Then
                        ' The account is chosen in order. A positive InwardClgReturnGLAc always
                        ' wins. Failing that, head-office banks use the IndBr or Br service-branch
                        ' GL, and other banks use the clearing or HO clearing GL. In each pair the
                        ' first is taken when the branch is the city's nodal branch. For example,
                        ' with InwardClgReturnGLAc 0, a non-HO bank and a nodal branch equal to
                        ' pBranchId, ClearingGLAc is used.
                        If glAcno.InwardClgReturnGLAc > 0 Then
                            gfClgAcno = glAcno.InwardClgReturnGLAc
                        ElseIf getBankNature = EnumClass.CBSBankTypeEnum.HO Then
                            If glAcno.NodalBranchCode = pBranchId Then
                                gfClgAcno = glAcno.IndBrClgGLAcForServBr
                            Else
                                gfClgAcno = glAcno.BrClgGLAcForServBr
                            End If
                        Else
                            If glAcno.NodalBranchCode = pBranchId Then
                                gfClgAcno = glAcno.ClearingGLAc
                            Else
                                gfClgAcno = glAcno.HOClearingGLAc
                            End If
                        End If
                    End If
                    glAcno = Nothing
                End If
                If gfClgAcno <> 0 Then
                    ' A zero amount posts nothing and returns True. A negative amount is still
                    ' posted.
                    If pTrnAmount <> 0 Then
                        InitTrn()

                        Me.AcNo = gfClgAcno
                        Me.BranchCode = pBranchId
                        Me.Amount = pTrnAmount
                        Me.CrDr = EnumClass.TransactionNatureEnum.UnclearedBalanceCredit
                        Me.TrnType = EnumClass.TransactionTypeEnum.IWCL_CLgRtn
                        Me.TrnDate = pTrnDate
                        Me.ChequeDate = pCheqDate
                        Me.ChequeNumber = 0
                        ' The text is cut to its first 400 characters, so a long original
                        ' particular is truncated rather than rejected.
                        Me.Particulars = Left("IR Return GL Voucher, Against Acno:" & pAgstAcno _
                           & " Against Trans# " & pOrgTransNo & " " & strOrgParticular, 400)
                        Me.Operator_Renamed = pOpr
                        Me.Supervisor = pSpr
                        Me.EntryNode = pEntryNode
                        Me.AuthorisationNode = pAuthoNode
                        Me.AuthorisationTime = Now
                        Me.ScrollID = pScrollId
                        Me.TrnProcessType = EnumClass.TransProcessEnum.CBS_CashBookTrans
                        Me.SystemGenerated = 1
                        Me.VoucherTakenFrom = EnumClass.ModuleTypesEnum.ClearingModule
                        Me.VoucherType = EnumClass.VoucherTypesEnum.Basic
                        If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                            RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0525"), _
                                Me.Auto_Renamed, pTrnAmount))
                        Else
                            bolRetVal = False
                            RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0526"))
                        End If
                    End If
                End If
            End If
            glAcno = Nothing
        Catch ex As Exception
            bolRetVal = False
        End Try

        ' The result is returned by assigning to the function name, so it still holds False when
        ' the Catch block has run.
        GenerateGLRevertClgEntry = bolRetVal
    End Function

    ''' <summary>
    ''' Returns True when the account's available balance covers pChgAmt, and gives that balance
    ''' back in crAvailBal. A shortfall or a missing account adds a message ending in "|" to
    ''' sOutAcMsg, so messages pile up across calls.
    ''' </summary>
    Private Function BalanceAvailForIwdRtnChg(ByVal pAcno As Object, ByRef sOutAcMsg As Object, _
            ByVal pChgAmt As Object, ByRef crAvailBal As Decimal) As Boolean
        Dim bankpar As bBankParameters
        Dim bolRecExists As Boolean

        Try
            bolRecExists = False
            ' The account is loaded only when Accounts is Nothing. An account already loaded on
            ' this object is reused as it is, and pAcno is then ignored.
            If Me.Accounts Is Nothing Then
                Me.Accounts = New bAccounts
                bolRecExists = Me.Accounts.GetRecord(pAcno, Nothing, 0, 0, True, True)
                If Not bolRecExists Then
                    sOutAcMsg = sOutAcMsg & GetBusinessMessage(BusinessResource.TransResource, "Trn0527") & "|"
                    Return False
                End If
            End If


            With Me.Accounts.AccountMaster
                ' Clear 500, flexi 0, drawing power 200 and freezing 100 give 600. A negative
                ' total is floored to 0 on the next line.
                crAvailBal = .ClearBalance + .FlexiBalance + .DrawingPower - .FreezingAmount
                If crAvailBal < 0 Then crAvailBal = 0
                If crAvailBal < pChgAmt Then
                    bankpar = New bBankParameters
                    ' With this bank parameter on, the balance handed back is forced to 0 when it
                    ' is short. For a charge of 750, the message then shows -750 instead of -150.
                    If bankpar.CheckBalanceForPendingCharges Then
                        crAvailBal = 0
                    End If
                    ' This class-level flag stays True after the call, so later code on this
                    ' object can see the shortfall.
                    mvarIsBalanceShort = True
                    sOutAcMsg = sOutAcMsg & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0528"), crAvailBal - pChgAmt) & "|"
                    Return False
                End If
            End With
            ' An exception falls through the empty Catch to the end of the function, which returns
            ' False, the Boolean default.
            Return True
        Catch ex As Exception

        Finally
            bankpar = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a pending-charge record of type IWCL_RtnChargesMark from the given values and returns
    ''' whether the insert succeeded. Amount and PendingAmount are stored exactly as passed, so the
    ''' caller decides how much of the charge is still pending.
    ''' </summary>
    Private Function MarkPendingChgForIwdRtnChg(ByVal pBranchId As Integer, ByVal pAcno As Double, _
        ByVal pTrnDate As Object, ByVal pPLAc As Double, ByVal pChgAmt As Decimal, _
        ByVal pChargesNo As EnumCharges.ChargesEnum, ByVal pChgDate As Object, ByVal pEntryNode As Integer, _
            ByVal pPendingAmt As Decimal, _
            ByVal pOpr As Integer, ByVal pSpr As Integer) As Boolean
        Dim penChg As New bPendingCharges

        Try
            penChg = New bPendingCharges
            With penChg
                .Acno = pAcno
                .BranchCode = pBranchId
                .PLAcNo = pPLAc
                .Amount = pChgAmt
                .ChargesNo = pChargesNo
                .ChargesDate = pChgDate
                .EntryNode = pEntryNode
                .PendingAmount = pPendingAmt
                .OperatorID = pOpr
                .Supervisor = pSpr
                .TrnType = EnumClass.IWCL_ReturnChgTransTypeEnum.IWCL_RtnChargesMark
                ' The insert result is kept in the function name so it can be returned after the
                ' object is released.
                MarkPendingChgForIwdRtnChg = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With
            penChg = Nothing
            Return MarkPendingChgForIwdRtnChg
        Catch ex As Exception
            ' Any exception during the insert is reported only as False.
            Return False
        End Try
    End Function

End Class
