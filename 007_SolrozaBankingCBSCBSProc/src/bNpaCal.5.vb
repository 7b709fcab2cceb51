' Classifies one loan account as NPA or normal for a working date and keeps its NPA and provision
' records in step. MarkNPA works on the account row in the shared drMain, using classification
' fields set beforehand: NPACD, NpaDate, the reason flags and the interest and principal rates.
' Each provision is written by reversing the earlier record of the same nature and then inserting
' or updating the record for the date, with the change added to shared running totals.
' CreatGlPlVoucher posts one batch ledger entry, and its ErrStr has to be checked along with its
' return value.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bNpaCal
    Inherits BusinessCommon
#Region " Member Variables "
#End Region


#Region " Private Data "

#End Region

    ''' <summary>
    ''' Returns True only when every required save succeeds; any failed InsertUpdateRecord exits
    ''' early with False, leaving earlier writes in place. NPACD above 1 takes the NPA branch, and
    ''' any other value restores the account to code 1.
    ''' </summary>
    Private Function MarkNPA(ByRef odPeriod As Short, ByRef WorkingDate As Date) As Boolean
        Dim objAc As bAccountMaster
        Dim objNpaPC As bNpaProvisionMaster
        Dim objAcInt As bInterestMaster
        Dim objCust As bCustomer
        Dim objN As dNpaCal
        Try
            MarkNPA = False
            objAc = New bAccountMaster
            objNpaPC = New bNpaProvisionMaster
            objAcInt = New bInterestMaster
            objNAc = New bNpaAcMaster
            ' No account record means nothing is changed and the result is False.
            If objAc.GetRecord(drMain("Acno"), True) = False Then Exit Function
            ' odPeriod is ByRef, so a zero or negative period is raised to 1 for the caller as
            ' well.
            If odPeriod <= 0 Then odPeriod = 1
            Dim ProvRev As Decimal
            Dim PendingAmt As Decimal
            Dim AutoNo As Integer
            ' The account keeps its earliest NPA date, and a stored earlier date also replaces the
            ' shared NpaDate. That NpaDate is then used as EffDate and as the customer's NPA date.
            ' For example, stored 10-Jan against a computed 15-Feb keeps 10-Jan for both.
            If NPACD > 1 Then
                If IsDBNull(objAc.NpaDate) = True Then
                    objAc.NpaDate = NpaDate
                Else
                    If objAc.NpaDate > NpaDate Then
                        objAc.NpaDate = NpaDate
                    Else
                        NpaDate = objAc.NpaDate
                    End If
                End If
                Dim tmpNPA As Short
                tmpNPA = objAc.NPACode
                objAc.NPACode = NPACD

                ' AutoNo 0 means there is no NPA row for this account on this date, so a new
                ' number is taken and the row is inserted. Otherwise the existing row is loaded
                ' and updated.
                AutoNo = objNAc.GetAutoNo(WorkingDate, drMain("Acno"))
                objNAc.GetRecord(AutoNo)
                objNAc.Acno = drMain("Acno")
                If AutoNo = 0 Then objNAc.Auto_Renamed = objNAc.getNextAuto
                objNAc.DateofCal = WorkingDate
                objNAc.BranchCode = drMain("BranchCode")
                objNAc.EffDate = NpaDate

                ' The calculation date is never set earlier than the account opening date.
                If objNAc.DateofCal < drMain("OpeningDate") Then
                    objNAc.DateofCal = drMain("OpeningDate")
                End If

                objNAc.NPACode = NPACD
                ' Each of the five reason columns is stored as 1 or 0 from its matching flag, so
                ' the record shows every condition that held.
                If blnDocRenewalDate = True Then
                    objNAc.NpaReasion1 = 1
                Else
                    objNAc.NpaReasion1 = 0
                End If

                If blnLmtRenewalDate = True Then
                    objNAc.NpaReasion2 = 1
                Else
                    objNAc.NpaReasion2 = 0
                End If

                If blnOverDueInstallment = True Then
                    objNAc.NpaReasion3 = 1
                Else
                    objNAc.NpaReasion3 = 0
                End If

                If blnOverDueInterest = True Then
                    objNAc.NpaReasion4 = 1
                Else
                    objNAc.NpaReasion4 = 0
                End If

                If blnExcessDP = True Then
                    objNAc.NpaReasion5 = 1
                Else
                    objNAc.NpaReasion5 = 0
                End If
                objNAc.Operator_Renamed = UserId
                objNAc.Status = 1
                If objNAc.InsertUpdateRecord(IIf(AutoNo = 0, DataUpdateEnum.Insert, DataUpdateEnum.Update)) = False Then Exit Function
                'Mark Ip Outstanding
                PendingAmt = objAcInt.getIntPending(rsMain.Rows(0)("Acno"), dInterestMaster.IntPendingType.IntAll)
                ' Interest provision of nature 1 is made only when interest is still pending. It
                ' is followed by moving that interest with InterestToNpaInt.
                If PendingAmt > 0 Then
                    ' The previous active provision of this nature is set to status 2. Its
                    ' NetAmount is kept in ProvRev so that only the difference is added to the
                    ' running total.
                    AutoNo = objNpaPC.getPrevProvisionAuto(drMain("Acno"), 1)
                    ProvRev = 0
                    If AutoNo > 0 Then
                        If objNpaPC.GetRecord(AutoNo) = True Then
                            ProvRev = objNpaPC.NetAmount
                            objNpaPC.Status = 2
                            If objNpaPC.InsertUpdateRecord(DataUpdateEnum.Update) = False Then Exit Function
                        End If
                    End If
                    If PendingAmt > 0 Then
                        AutoNo = objNpaPC.GetAutoNo(WorkingDate, drMain("Acno"), 1)
                        objNpaPC.GetRecord(AutoNo)
                        If AutoNo = 0 Then objNpaPC.Auto_Renamed = objNpaPC.getNextAuto
                        objNpaPC.Acno = drMain("Acno")
                        objNpaPC.DateofCalculation = Format(WorkingDate, "dd-MMM-yyyy")
                        objNpaPC.NPACode = IIf(IsDBNull(drMain("NPACode")), 1, drMain("NPACode"))
                        objNpaPC.NpaNature = 1
                        objNpaPC.BaseAmount = PendingAmt
                        objNpaPC.ProvisionRate = dblIPRate
                        ' Interest provision is rounded to 2 decimals on the absolute pending
                        ' amount, for example 1234.56 at 10 gives 123.46.
                        objNpaPC.Provision = (Math.Round((Math.Abs(objNpaPC.BaseAmount) * (dblIPRate / 100)), 2))
                        ' Only the change goes into the total. A new provision of 123.46 against a
                        ' reversed 100.00 adds 23.46.
                        TurnNpaInterestProvisionCr = TurnNpaInterestProvisionCr + (objNpaPC.Provision - ProvRev)
                        objNpaPC.NetAmount = objNpaPC.Provision
                        objNpaPC.Operator_Renamed = UserId
                        objNpaPC.Status = 1
                        objNpaPC.GlPlAcRef = 0

                        If objNpaPC.InsertUpdateRecord(IIf(AutoNo = 0, DataUpdateEnum.Insert, DataUpdateEnum.Update)) = False Then Exit Function
                    End If
                    If InterestToNpaInt(drMain("Acno"), WorkingDate) = False Then Exit Function
                End If

                'NpaDr
                AutoNo = objNpaPC.getPrevProvisionAuto(drMain("Acno"), 2)
                ProvRev = 0
                ' Principal provision of nature 2 is always rewritten in the NPA branch, whatever
                ' the balance sign.
                If AutoNo > 0 Then
                    If objNpaPC.GetRecord(AutoNo) = True Then
                        ProvRev = objNpaPC.NetAmount
                        objNpaPC.Status = 2
                        If objNpaPC.InsertUpdateRecord(DataUpdateEnum.Update) = False Then Exit Function
                    End If
                End If

                AutoNo = objNpaPC.GetAutoNo(WorkingDate, drMain("Acno"), 2)
                objNpaPC.GetRecord(AutoNo)
                If AutoNo = 0 Then objNpaPC.Auto_Renamed = objNpaPC.getNextAuto
                objNpaPC.Acno = drMain("Acno")
                objNpaPC.DateofCalculation = Format(WorkingDate, "dd-MMM-yyyy")
                objNpaPC.NPACode = NPACD
                objNpaPC.NpaNature = 2
                objNpaPC.BaseAmount = drMain("ClearBalance")
                objNpaPC.ProvisionRate = dblAPRate
                ' Principal provision is rounded to whole units on the absolute ClearBalance. For
                ' example, -150000 at 15 gives 22500, and with a reversed 20000 the total rises by
                ' 2500.
                objNpaPC.Provision = (Math.Round((Math.Abs(objNpaPC.BaseAmount) * (dblAPRate / 100)), 0))
                NpaPrincipalProvisionCr = NpaPrincipalProvisionCr + (objNpaPC.Provision - ProvRev)
                objNpaPC.NetAmount = objNpaPC.Provision
                objNpaPC.Operator_Renamed = UserId
                objNpaPC.Status = 1
                If objNpaPC.InsertUpdateRecord(IIf(AutoNo = 0, DataUpdateEnum.Insert, DataUpdateEnum.Update)) = False Then Exit Function
                'Mark Ip Outstanding
                PendingAmt = objAcInt.getIntPending(drMain("Acno"), dInterestMaster.IntPendingType.IntAll)
                ' Nature 3 uses the same interest base and rate as nature 1, but it adds nothing
                ' to any running total.
                If PendingAmt > 0 Then
                    AutoNo = objNpaPC.getPrevProvisionAuto(drMain("Acno"), 3)
                    ProvRev = 0
                    If AutoNo > 0 Then
                        If objNpaPC.GetRecord(AutoNo) = True Then
                            ProvRev = objNpaPC.NetAmount
                            objNpaPC.Status = 2
                            If objNpaPC.InsertUpdateRecord(DataUpdateEnum.Update) = False Then Exit Function
                        End If
                    End If
                    AutoNo = objNpaPC.GetAutoNo(WorkingDate, drMain("Acno"), 3)
                    objNpaPC.GetRecord(AutoNo)
                    If AutoNo = 0 Then objNpaPC.Auto_Renamed = objNpaPC.getNextAuto
                    objNpaPC.Acno = drMain("Acno")
                    objNpaPC.DateofCalculation = Format(WorkingDate, "dd-MMM-yyyy")
                    objNpaPC.NPACode = IIf(IsDBNull(drMain("NPACode")), 1, drMain("NPACode"))
                    objNpaPC.NpaNature = 3
                    objNpaPC.BaseAmount = PendingAmt
                    objNpaPC.ProvisionRate = dblIPRate
                    objNpaPC.Provision = (Math.Round((Math.Abs(objNpaPC.BaseAmount) * (dblIPRate / 100)), 2))
                    objNpaPC.NetAmount = objNpaPC.Provision
                    objNpaPC.Operator_Renamed = UserId
                    objNpaPC.Status = 1
                    objNpaPC.GlPlAcRef = 0

                    If objNpaPC.InsertUpdateRecord(IIf(AutoNo = 0, DataUpdateEnum.Insert, DataUpdateEnum.Update)) = False Then Exit Function
                End If
                'Update Customer
                objCust = New bCustomer
                ' The customer is marked NPA with the same date used for the account. The result
                ' of this save is not checked.
                If objCust.GetRecord(drMain("CustomerNumber")) Then
                    objCust.NpaDate = NpaDate
                    objCust.IsNPA = 1
                    objCust.InsertUpdateRecord(DataUpdateEnum.Update)
                End If
                objCust = Nothing

            Else
                'Normalise
                If drMain("NPACode") > 1 Then
                    ' UpdateNpaRevers runs only when the account row was NPA before this pass.
                    UpdateNpaRevers()
                End If
                objAc.NPACode = 1
                objAc.NpaDate = DBNull.Value

                ' Only an existing NPA row for this date is closed, with status 9, cleared reasons
                ' and the normal date. If there is no such row, nothing is written here.
                AutoNo = objNAc.GetAutoNo(WorkingDate, drMain("Acno"))
                If AutoNo > 0 Then
                    If objNAc.GetRecord(AutoNo) = True Then
                        objNAc.NpaReasion1 = 0
                        objNAc.NpaReasion2 = 0
                        objNAc.NpaReasion3 = 0
                        objNAc.NpaReasion4 = 0
                        objNAc.NpaReasion5 = 0
                        objNAc.Status = 9
                        objNAc.NormalDate = WorkingDate
                        objNAc.Operator_Renamed = UserId
                        If objNAc.InsertUpdateRecord(DataUpdateEnum.Update) = False Then Exit Function
                    End If
                End If

                ' The active principal provision is reversed before any replacement is written.
                AutoNo = objNpaPC.getPrevProvisionAuto(drMain("Acno"), 2)
                ProvRev = 0
                If AutoNo > 0 Then
                    If objNpaPC.GetRecord(AutoNo) = True Then
                        ProvRev = objNpaPC.NetAmount
                        objNpaPC.Status = 2
                        If objNpaPC.InsertUpdateRecord(DataUpdateEnum.Update) = False Then Exit Function
                    End If
                End If


                ' A debit balance still gets a principal provision, and the total changes by the
                ' difference. Otherwise the whole reversed amount is taken off the total, for
                ' example 22500 reversed lowers it by 22500.
                If drMain("ClearBalance") < 0 Then
                    AutoNo = objNpaPC.GetAutoNo(WorkingDate, drMain("Acno"), 2)
                    objNpaPC.GetRecord(AutoNo)
                    If AutoNo = 0 Then objNpaPC.Auto_Renamed = objNpaPC.getNextAuto
                    objNpaPC.Acno = drMain("Acno")
                    objNpaPC.DateofCalculation = WorkingDate
                    objNpaPC.NPACode = NPACD
                    objNpaPC.NpaNature = 2
                    objNpaPC.BaseAmount = drMain("ClearBalance")
                    objNpaPC.ProvisionRate = dblAPRate
                    objNpaPC.Provision = (Math.Round((Math.Abs(objNpaPC.BaseAmount) * (dblAPRate / 100)), 0))
                    NpaPrincipalProvisionCr = NpaPrincipalProvisionCr + (objNpaPC.Provision - ProvRev)
                    objNpaPC.NetAmount = objNpaPC.Provision
                    objNpaPC.Operator_Renamed = UserId
                    objNpaPC.Status = 1
                    If objNpaPC.InsertUpdateRecord(IIf(AutoNo = 0, DataUpdateEnum.Insert, DataUpdateEnum.Update)) = False Then Exit Function
                Else
                    NpaPrincipalProvisionCr = NpaPrincipalProvisionCr - ProvRev
                End If

                'Check Other A/C of that party
                objCust = New bCustomer
                objN = New dNpaCal
                ' The customer's NPA flag is cleared only when the customer record loads, it
                ' currently shows NPA, and no other NPA account is counted for this account
                ' number.
                If (objN.GetCustomerOtherNpaAcCount(drMain("Acno")) = (0)) AndAlso (objCust.GetRecord(drMain("CustomerNumber"))) AndAlso (objCust.IsNPA = 1) Then
                    objCust.NPARevDate = WorkingDate
                    objCust.IsNPA = 0
                    objCust.InsertUpdateRecord(DataUpdateEnum.Update)
                End If
                objCust = Nothing
                objN = Nothing
            End If
            ' The account record is saved last, after the NPA and provision rows, on both
            ' branches. Its save result does not affect the return value.
            objAc.InsertUpdateRecord(DataUpdateEnum.Update)
            MarkNPA = True
        Catch ex As Exception
            ' Any exception is rethrown, wrapped with the method and module names, so callers see
            ' an error rather than False.
            Throw LANVOVEXError(ex, "MarkNPA", g_modName)
        Finally
            objCust = Nothing
            objN = Nothing
            objAc = Nothing
            objAcInt = Nothing
            objNpaPC = Nothing
        End Try
    End Function

    Private Function AccountTypeUpdate(ByRef BrCode As Integer, ByRef AcType As Short, ByRef updateAcTyp As Boolean) As Boolean

    End Function

    ''' <summary>
    ''' Returns True whenever no exception occurs, including when Amount is not positive and no
    ''' voucher is made. Callers must also check that ErrStr is empty to know whether an entry was
    ''' posted.
    ''' </summary>
    Private Function CreatGlPlVoucher(ByRef BrCode As Integer, ByRef tAcNo As Double, ByRef TrTyp As Short, ByRef Amount As Decimal, ByRef nParticular As String, ByRef ErrStr As String) As Boolean
        Dim objTrn As bDailyTransactions
        Try
            CreatGlPlVoucher = False
            ErrStr = ""
            objTrn = New bDailyTransactions
            ' Zero or negative amounts are skipped, with no error text.
            If Amount > 0 Then
                With objTrn
                    ' The entry is dated with the branch's working date, not a date passed in by
                    ' the caller.
                    .TrnDate = FetchWorkingDate(BrCode)
                    .CrDr = TrTyp
                    .TrnType = 3
                    .AcType = Me(tAcNo)
                    .AcNo = tAcNo
                    .Amount = Amount
                    .Authorised = 1
                    .EntryNode = TerminalID
                    .Supervisor = UserId
                    .TrnAuto = UserId
                    .Particulars = nParticular
                    .TrnProcessType = TransProcessEnum.BatchProcessing
                    .VoucherType = VoucherTypesEnum.CashVoucher

                    .BranchCode = BrCode
                    .VoucherTakenFrom = ModuleTypesEnum.enuHoForm
                    ' The later assignment replaces BatchProcessing, so the entry is stored as an
                    ' NPA calculation process.
                    .TrnProcessType = TransProcessEnum.enuNpaCalculation
                    ' Invalid entries are not inserted; their validation text is returned through
                    ' ErrStr.
                    If .IsValid Then
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    Else
                        ErrStr = .ErrorStr
                    End If
                End With
            End If
            CreatGlPlVoucher = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreatGlPlVoucher", g_modName)
        Finally
            objTrn = Nothing
        End Try
    End Function
End Class
