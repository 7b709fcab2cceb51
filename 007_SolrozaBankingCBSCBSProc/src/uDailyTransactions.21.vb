' Turns a batch of uploaded fixed-width cash-coupon records into posted transactions, and supplies
' helpers for charge vouchers, charge waivers, sweep funding and authorisation. Posting is a
' two-step flow: ProcessingNormalAsciiFileData checks each record and builds a caret-and-pipe
' voucher string, which the caller later hands to MakeEntryOFNormalAsciiData to insert record by
' record. Both steps work through the object's shared current-transaction properties (AcNo, CrDr,
' Amount, ChequeNumber, Particulars and the rest). Each record overwrites these before IsValid or
' InsertUpdateRecord reads them, so every field a step needs must be set again for each record.
' GenerateIRChargesVouchers uses the same property state for its two legs, while PassTrn and
' PassTransferBatch copy authoriser settings into a new bDailyTransactions and delegate to it.
#Region "Imports"
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Math
Imports Solroza.Banking.CBS.ServicesClass
#End Region

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region "Variables"
#End Region

#Region "Events..."
#End Region

#Region "Functions, Subs"

    ''' <summary>
    ''' Splits the batch on "|" and reads each record by fixed columns: characters 1-13 hold the
    ''' account number, 14-15 the nature code, 16-29 the amount, 30-36 the cheque number and 37-66
    ''' the particulars. Valid records add to the credit or debit total and list, and also to the
    ''' voucher string. Invalid records add to the remaining total and the invalid list. The ByRef
    ''' totals are added to whatever the caller passed in, not reset. Returns True only if the loop
    ''' finishes; any exception returns False.
    ''' </summary>
    Public Function ProcessingNormalAsciiFileData(ByVal sDataToProcess As String, ByVal lgBranchId As Integer, ByVal iOpr As Integer, ByVal lgEntryNode As Integer, _
    ByRef sRtnInValidData As String, ByRef sRtnCrData As String, ByRef sRtnDrData As String, ByRef sRtnVoucherData As String, _
    ByRef crTotCrAmt As Decimal, ByRef crTotDrAmt As Decimal, ByRef crTotRmgAmt As Decimal, ByRef bTrfBatchTallied As Boolean) As Boolean
        Dim counter As Integer
        Dim bValidate As Boolean
        Dim sDataToStore As String = ""
        Dim sCrData As String = ""
        Dim sDrData As String = ""
        Dim sVchData As String = ""
        Dim sData As String
        Dim sSendData As String
        Dim arrData As Object
        Dim arrDataField As Object
        Dim dtCurrentDate As Object
        Try
            sData = sDataToProcess
            'UPGRADE_WARNING: Couldn't resolve default property of object FetchWorkingDate(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            dtCurrentDate = FetchWorkingDate(CInt(lgBranchId))
            'UPGRADE_WARNING: Couldn't resolve default property of object arrData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            arrData = Split(sDataToProcess, "|")
            ' Every element must be a full record. An empty element, such as one left by a
            ' trailing "|", makes CDbl fail, and the whole call then returns False.
            For counter = 0 To UBound(arrData) Step 1
                'UPGRADE_WARNING: Couldn't resolve default property of object arrData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                arrDataField = Split(arrData(counter), " ")
                'UPGRADE_WARNING: Couldn't resolve default property of object arrData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                AcNo = CDbl(Mid(arrData(counter), 1, 13))
                ' All dates come from the branch working date fetched once before the loop, never
                ' from the record itself.
                BranchCode = CInt(lgBranchId)
                TrnDate = dtCurrentDate
                ChequeDate = dtCurrentDate
                'UPGRADE_WARNING: Couldn't resolve default property of object arrData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                CrDr = CInt(Val(Mid(arrData(counter), 14, 2)))
                'UPGRADE_WARNING: Couldn't resolve default property of object arrData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Amount = CDec(Val(Mid(arrData(counter), 16, 14)))
                'UPGRADE_WARNING: Couldn't resolve default property of object arrData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                ChequeNumber = CInt(Val(Mid(arrData(counter), 30, 7)))
                'UPGRADE_WARNING: Couldn't resolve default property of object arrData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Particulars = Mid(arrData(counter), 37, 30)
                ' Validation uses CashVoucher and ChequeTransferwithoutCBS, while posting in
                ' MakeEntryOFNormalAsciiData uses different voucher and module types.
                TrnType = CShort(CType(EnumClass.TransactionTypeEnum.Cash_Coupon, Integer))
                VoucherType = CType(EnumClass.VoucherTypesEnum.CashVoucher, EnumClass.VoucherTypesEnum)
                VoucherTakenFrom = CType(EnumClass.ModuleTypesEnum.ChequeTransferwithoutCBS, EnumClass.ModuleTypesEnum)
                Operator_Renamed = iOpr
                EntryNode = CShort(lgEntryNode)
                ' IsValid reads the shared properties just set, so the record's fields must all be
                ' assigned before this call.
                bValidate = IsValid()
                ' Display format for the credit, debit and invalid lists is
                ' AcNo^AccountName^CrDr^Amount^ChequeNumber^Particulars. Each record in these
                ' lists ends with "|".
                sSendData = AcNo & _
                            "^" & Accounts.Name & _
                            "^" & CrDr & _
                            "^" & Amount & _
                            "^" & ChequeNumber & _
                            "^" & Particulars
                If bValidate = True Then
                    ' Nature codes numerically below TransactionNatureEnum.Debit count as credits,
                    ' and everything else counts as a debit.
                    If CrDr < EnumClass.TransactionNatureEnum.Debit Then
                        crTotCrAmt = crTotCrAmt + Amount
                        sCrData = sCrData & sSendData & "|"
                    Else
                        crTotDrAmt = crTotDrAmt + Amount
                        sDrData = sDrData & sSendData & "|"
                    End If

                    ' Voucher format is AcNo^CrDr^Amount^ChequeNumber^ChequeDate^Particulars. This
                    ' field order is exactly what MakeEntryOFNormalAsciiData reads back at indexes
                    ' 0 to 5.
                    sSendData = AcNo & "^" & _
                    CrDr & "^" & _
                    Amount & "^" & _
                    ChequeNumber & "^" & _
                    ChequeDate & "^" & _
                    Particulars
                    sVchData = sVchData & sSendData & "|"

                Else
                    ' Rejected amounts are totalled apart and kept out of the tally check below.
                    crTotRmgAmt = crTotRmgAmt + Amount
                    sDataToStore = sDataToStore & sSendData & "|"
                End If

            Next
            sRtnCrData = sCrData
            sRtnDrData = sDrData
            sRtnInValidData = sDataToStore
            sRtnVoucherData = sVchData
            ' The batch counts as tallied only when the accumulated credits equal the accumulated
            ' debits exactly. For example, credits of 1500 and debits of 1500 tally, but 1500 and
            ' 1499.99 do not.
            If crTotCrAmt = crTotDrAmt Then
                bTrfBatchTallied = True
            Else
                bTrfBatchTallied = False
            End If
            Return True

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Posts the voucher string built by ProcessingNormalAsciiFileData, one InsertUpdateRecord per
    ''' record. It stops at the first failed insert and returns False; records already inserted are
    ''' not undone here. Returns False for an empty string, for a string holding only empty
    ''' elements, or on an exception, whose message is raised through NotifyEventMsg.
    ''' </summary>
    Public Function MakeEntryOFNormalAsciiData(ByVal lgBranchId As Integer, ByVal iOpr As Integer, _
    ByVal lgEntryNode As Integer, ByVal strData As String) As Boolean

        Dim counter As Integer
        Dim bUpdate As Boolean
        Dim lgFirstAutono As Integer
        Dim dtCurrentDate As Object
        Dim arrTempData As Object
        Dim arrData As Object

        Try
            'UPGRADE_WARNING: Couldn't resolve default property of object FetchWorkingDate(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            dtCurrentDate = FetchWorkingDate(lgBranchId)
            ' An empty input skips all work and leaves the default False result.
            If strData <> "" Then
                lgFirstAutono = 0
                bUpdate = False
                'UPGRADE_WARNING: Couldn't resolve default property of object arrData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                arrData = Split(strData, "|")
                For counter = 0 To UBound(arrData) Step 1
                    'UPGRADE_WARNING: Couldn't resolve default property of object arrData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If CStr(arrData(counter)) = "" Then Continue For
                    ' Fields are positional, so an element with fewer than six caret-separated
                    ' parts fails on the missing index and ends up in the Catch.
                    arrTempData = Split(arrData(counter), "^")

                    'UPGRADE_WARNING: Couldn't resolve default property of object arrTempData(0). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    'UPGRADE_WARNING: Couldn't resolve default property of object arrTempData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    AcNo = Val(arrTempData(0))
                    BranchCode = lgBranchId
                    TrnDate = dtCurrentDate
                    'UPGRADE_WARNING: Couldn't resolve default property of object arrTempData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    CrDr = CInt(Val(arrTempData(1)))
                    'UPGRADE_WARNING: Couldn't resolve default property of object arrTempData(2). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Amount = CDec(Val(arrTempData(2)))
                    'UPGRADE_WARNING: Couldn't resolve default property of object arrTempData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    ChequeNumber = CInt(Val(arrTempData(3)))
                    'UPGRADE_WARNING: Couldn't resolve default property of object arrTempData(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    ChequeDate = arrTempData(4)
                    'UPGRADE_WARNING: Couldn't resolve default property of object arrTempData(5). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Particulars = CStr(arrTempData(5))
                    TrnType = CShort(CType(EnumClass.TransactionTypeEnum.Cash_Coupon, Integer))
                    Operator_Renamed = iOpr
                    EntryNode = CShort(lgEntryNode)

                    ' Posting switches to the Cash_Deposit_by_Drawee voucher type and the
                    ' HOST_CASH_Coupons_ICONS module, whatever type was used during validation.
                    VoucherType = CType(EnumClass.VoucherTypesEnum.Cash_Deposit_by_Drawee, EnumClass.VoucherTypesEnum)
                    VoucherTakenFrom = CType(EnumClass.ModuleTypesEnum.HOST_CASH_Coupons_ICONS, EnumClass.ModuleTypesEnum)
                    ' Insert mode 1 is used for every record. On success, Auto_Renamed and
                    ' ScrollID hold the values for the record just inserted.
                    bUpdate = InsertUpdateRecord(CType(1, EnumClass.DataUpdateEnum))
                    ' A failed insert ends the batch at once. Later records are not attempted, and
                    ' the summary message is not raised.
                    If bUpdate = False Then
                        MakeEntryOFNormalAsciiData = False
                        RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0357"))
                        Exit Function
                    Else
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0358"), Auto_Renamed))
                    End If

                    ' Only the first successful insert sets lgFirstAutono, so the closing message
                    ' reports the scroll where the batch started.
                    If lgFirstAutono = 0 Then
                        lgFirstAutono = ScrollID
                    End If
                Next counter
                ' bUpdate stays False when every element was empty, so the function then returns
                ' False without a summary.
                If bUpdate = True Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0359"), lgFirstAutono))
                    MakeEntryOFNormalAsciiData = True
                End If
            End If
        Catch ex As Exception
            ' An exception is reported only as a message, and the function returns False.
            RaiseEvent NotifyEventMsg(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper over GetChargesAmount. iPatternNo is passed ByRef, so any change the callee
    ''' makes to it reaches this method's caller.
    ''' </summary>
    Private Function getCalChargesAmount(ByVal iChgType As EnumClass.ChargesPatternIdEnum, _
                                         ByRef iPatternNo As Short, _
                                         ByVal crAmount As Decimal) As Decimal


        getCalChargesAmount = GetChargesAmount(iChgType, iPatternNo, crAmount)

    End Function

    ''' <summary>
    ''' Looks up a waiver for the account, charge type and date, and returns the charge reduced by
    ''' the waiver percentage. For example, 200 with a 25 percent waiver gives 200 - 50 = 150. With
    ''' no waiver record, a zero percentage or an exception, it returns 0, not crCalcAmount.
    ''' </summary>
    Private Function getWaivedCharges(ByVal dblAcNo As Double, ByVal vTrnDate As Object, _
    ByVal iChgType As EnumCharges.ChargesEnum, ByVal crCalcAmount As Decimal) As Decimal

        Dim objChgWaiverData As New bChargesWaiver

        Try
            objChgWaiverData = New bChargesWaiver
            If objChgWaiverData.GetRecordByAcno_ChgType_Date(dblAcNo, vTrnDate, iChgType) Then
                If objChgWaiverData.Percentage > 0 Then
                    getWaivedCharges = crCalcAmount - (crCalcAmount * objChgWaiverData.Percentage / 100)
                End If
            End If
            objChgWaiverData = Nothing
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Posts an inward-return charge as two vouchers of equal amount pInwdChgAmt: first against the
    ''' customer account, then against the profit-and-loss account dblPLAcno. The second leg reuses
    ''' the property state of the first, changing only the fields reassigned below. On success,
    ''' pOutScrollId receives the scroll of the second leg. Returns False if either insert fails or
    ''' an exception occurs.
    ''' </summary>
    Private Function GenerateIRChargesVouchers(ByVal dblAcNo As Double, _
                                               ByVal dblPLAcno As Double, _
                                               ByVal lgBranchId As Integer, _
                                               ByVal pTrnAmt As Decimal, _
                                               ByVal pInwdChgAmt As Decimal, _
                                               ByVal pOpr As Integer, ByVal pNodeId As Integer, _
                                               ByVal pTrnDate As Object, _
                                               ByVal pCheqDate As Object, ByVal pCheqNo As Integer, ByRef pOutScrollId As Integer, Optional ByVal orgParticular As String = "") As Boolean


        Dim vCurrency As String = ""
        Try
            'Fetch account currency
            vCurrency = gAcCurrency(dblAcNo)
            ' InitTrn runs before the first leg so that no field from an earlier transaction leaks
            ' into the charge voucher.
            InitTrn()
            AcNo = dblAcNo
            BranchCode = lgBranchId
            Amount = pInwdChgAmt
            ' Nature code 6 is used for the customer leg. The second leg below uses 3.
            CrDr = CType(6, EnumClass.TransactionNatureEnum)
            TrnType = CType(EnumClass.TransactionTypeEnum.IR_Returned_Charges, Int16)
            TrnDate = pTrnDate
            ChequeDate = pCheqDate
            ChequeNumber = 0
            ' Particulars are cut to 400 characters so a long original narration cannot overflow
            ' the field.
            Particulars = Left("IR Return charges for cheque number " & pCheqNo & " " & orgParticular, 400)
            Operator_Renamed = pOpr
            Supervisor = pOpr
            EntryNode = CShort(pNodeId)
            AuthorisationNode = CShort(pNodeId)
            AuthorisationTime = Now
            TrnProcessType = CType(EnumClass.TransProcessEnum.SystemProcess, EnumClass.TransProcessEnum)
            SystemGenerated = 1
            VoucherTakenFrom = EnumClass.ModuleTypesEnum.ByCBS
            VoucherType = EnumClass.VoucherTypesEnum.IR_Returned_Charges
            CurrencyCode = vCurrency
            ' Charges post in the account's own currency at rate 1, so the currency amount equals
            ' Amount.
            CurrencyAmount = Amount
            CurrencyRate = 1
            'insert charges...
            If InsertUpdateRecord(CType(1, EnumClass.DataUpdateEnum)) Then
                RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0361"), Auto_Renamed, pInwdChgAmt))

                ' The second leg keeps Amount, TrnType, dates, operator and voucher type from the
                ' first leg. Its particulars quote the first leg's Auto_Renamed, which is why they
                ' are built after the first insert.
                vCurrency = gAcCurrency(dblPLAcno)
                AcNo = dblPLAcno
                CrDr = 3 'for charges credit charges account
                Particulars = "IR Return charges, Against Acno:" & dblAcNo & " And Trans# " & Auto_Renamed
                AuthorisationTime = Now
                TrnProcessType = CType(EnumClass.TransProcessEnum.SystemProcess, EnumClass.TransProcessEnum)
                CurrencyCode = vCurrency
                CurrencyAmount = Amount
                CurrencyRate = 1

                If InsertUpdateRecord(CType(1, EnumClass.DataUpdateEnum)) Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0363"), Auto_Renamed, pInwdChgAmt))
                    ' ScrollID is read after the second insert, so the caller gets the scroll
                    ' holding both legs or the latest one, depending on how InsertUpdateRecord
                    ' assigns it.
                    pOutScrollId = Me.ScrollID
                Else
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0364")) 'Filed to make charges entry.    
                    Return False
                End If

            Else
                RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0365")) 'Filed to make charges entry.    
                Return False
            End If
            ' Reached only when both inserts succeed.
            GenerateIRChargesVouchers = True

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Delegates the flag update to the data layer and returns its result. Because the result is
    ''' set to True before the call, an exception thrown inside the Try leaves it True.
    ''' </summary>
    Public Function UpdateImmediatePrintFlag(ByVal lgBranchId As Integer, ByVal lgAuto As Integer) As Boolean

        Dim objData As New dDailytransactions

        Try
            UpdateImmediatePrintFlag = True
            objData = New dDailytransactions
            UpdateImmediatePrintFlag = objData.UpdateImmediatePrintFlag(lgBranchId, lgAuto)
            objData = Nothing
        Catch ex As Exception
        End Try

    End Function

    Private Function getHowManyTimesChequeReturn(ByVal dblAcNo As Double, ByVal lgChqNo As Integer) As Int16

        Dim objData As New bInwardReturn

        Try
            objData = New bInwardReturn
            ' The data layer takes the cheque number first and the account number second. An
            ' exception returns 0.
            getHowManyTimesChequeReturn = objData.NoofTimesChequeReturned(lgChqNo, dblAcNo)
            objData = Nothing
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Picks source accounts that can fund crHowMuchMoney, plus any sweep charges, for the given
    ''' account and date. For each chosen account it appends "AcNo,amount|" to vFromAcnos, which is
    ''' added to, not cleared. Returns True once the picked amounts reach the target. Returns False
    ''' when no source exists, when the sources cannot cover the target, or on an exception.
    ''' </summary>
    Private Function getFundsForVchPassing(ByVal dblAcNo As Double, ByVal lgBranchId As Integer, _
                                           ByVal crHowMuchMoney As Decimal, ByVal vTrnDate As Object, _
                                           ByRef vFromAcnos As String) As Boolean


        Dim objDaoFundsSweeping As New dFundsSweeping
        Dim dtVals As DataTable = New DataTable
        Dim dtRow As DataRow
        Dim crFetchAmount As Decimal
        Dim crTotAmount As Decimal = 0
        Dim lgFetchAmount As Decimal ' For how much this particular Transfer can trfer the money to the given account
        Dim lgMaxAmtForTrf As Decimal
        Dim crCBal As Decimal
        Dim crShadowDr As Decimal
        Dim crAllowOD As Decimal
        Dim crCalAmount As Decimal = 0
        Dim lgMultipleOf As Decimal
        Dim dblFundsSweepCharges As Double
        Dim crTotFundsSweepCharges As Decimal
        Dim lgTempMul As Decimal

        Try
            objDaoFundsSweeping = New dFundsSweeping
            'UPGRADE_WARNING: Couldn't resolve default property of object vTrnDate. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            dtVals = objDaoFundsSweeping.GetValidListForTrf(CLng(dblAcNo), CDate(vTrnDate))
            ' No eligible source accounts means no funding, and vFromAcnos is left untouched.
            If dtVals Is Nothing OrElse dtVals.Rows.Count = 0 Then
                getFundsForVchPassing = False
                Exit Function
            End If

            ' Sweep charges are added to the target, so the sources must also cover the charge for
            ' sweeping.
            crTotFundsSweepCharges = getFundsSweepChgs(dblAcNo, lgBranchId, vTrnDate, crHowMuchMoney, dblFundsSweepCharges)

            If crTotFundsSweepCharges > 0 Then
                crHowMuchMoney = crHowMuchMoney + crTotFundsSweepCharges
            End If

            For Each dtRow In dtVals.Rows
                ' Null balance columns count as 0, so a row with no data offers nothing.
                crCBal = IIf(IsDBNull(dtRow("ClearBalance")), 0, dtRow("ClearBalance"))
                crShadowDr = IIf(IsDBNull(dtRow("ShadowDr")), 0, dtRow("ShadowDr"))
                crAllowOD = IIf(IsDBNull(dtRow("DestMinBal")), 0, dtRow("DestMinBal"))

                ' Usable funds are the clear balance less shadow debits and the destination
                ' minimum balance. For example, 5000 - (300 + 700) = 4000.
                crCalAmount = crCBal - (crShadowDr + crAllowOD)

                If IsDBNull(dtRow("InMultipleOf")) Then
                    lgMultipleOf = 0
                Else
                    lgMultipleOf = dtRow("InMultipleOf")
                End If
                ' Both branches give the still-uncovered amount, which is the whole target before
                ' any source is taken.
                lgTempMul = IIf(crTotAmount = 0, crHowMuchMoney, crHowMuchMoney - crTotAmount)

                ' The uncovered amount is rounded up to the next multiple of InMultipleOf. For
                ' example, 1250 with a multiple of 500 gives 1250 mod 500 = 250, so it becomes
                ' 1250 - 250 + 500 = 1500. Exact multiples and a multiple of 0 are left unchanged.
                If lgMultipleOf > 0 Then
                    lgMaxAmtForTrf = lgTempMul Mod lgMultipleOf
                    If lgMaxAmtForTrf > 0 Then
                        lgTempMul = ((lgTempMul - lgMaxAmtForTrf) + lgMultipleOf)
                        ' increase the fetching amt to mul of the asked amount
                    End If
                End If

                ' A source is used only if it can cover the whole rounded remainder. Smaller
                ' sources are skipped, not drawn partly.
                If crCalAmount >= lgTempMul Then
                    ' The amount taken is capped at the row's MaxAmtForTrf, so one source may
                    ' cover only part of the remainder, and later rows cover the rest.
                    If lgTempMul >= dtRow("MaxAmtForTrf") Then
                        crCalAmount = dtRow("MaxAmtForTrf")
                    Else
                        crCalAmount = lgTempMul
                    End If
                    ' Worked case: a target of 1000 plus 20 in charges gives 1020. A source with
                    ' 800 usable is skipped. The next has 5000 usable, capped at 600, so it adds
                    ' "A2,600|". The last covers the remaining 420 and adds "A3,420|". The total
                    ' reaches 1020, and the function returns True.
                    vFromAcnos = vFromAcnos & dtRow("AcNo") & "," & crCalAmount & "|"
                    crTotAmount = crTotAmount + crCalAmount
                    ' The function returns as soon as the target is met, so later rows are never
                    ' examined.
                    If crTotAmount >= crHowMuchMoney Then
                        getFundsForVchPassing = True
                        Exit Function
                    End If
                End If
            Next

            objDaoFundsSweeping = Nothing
            dtVals = Nothing

        Catch ex As Exception
        End Try

    End Function
#End Region

    ' The voucher is passed by bDailyTransactions.PassTrn, which loads it afresh by RecordNo, with
    ' this object's authoriser, module and loan-breakup settings. ErrorStr carries its reasons back.
    Public Function PassTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, ByVal AuthoId As EnumClass.AuthoIDEnum, Optional ByVal blnTransaction As Boolean = False) As Boolean
        Dim objTrn As New bDailyTransactions
        Try
            objTrn.Supervisor = Supervisor
            objTrn.AuthorisationNode = AuthorisationNode
            objTrn.AuthorisationTime = AuthorisationTime
            objTrn.ModuleCode = ModuleCode
            objTrn.LoanRepayWithBreakup = LoanRepayWithBreakup
            ' A missing Accounts object is replaced with a new bAccounts, so the delegate never
            ' receives Nothing.
            objTrn.Accounts = If(Accounts, New bAccounts)
            PassTrn = objTrn.PassTrn(BranchID, RecordNo, AuthoId, 0, blnTransaction)
            ' ErrorStr is copied back only when the delegate returns normally. On an exception,
            ' the error is wrapped with this method's name and the module name, then rethrown.
            ErrorStr = objTrn.ErrorStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTrn", g_modName)
        Finally
            objTrn = Nothing
        End Try
    End Function

    ' The scroll's transfer batch is passed or rejected token by token by
    ' bDailyTransactions.PassTransferBatch with this object's authoriser.
    Public Function PassTransferBatch(ByVal OptionForAutho As EnumClass.TransactionPassRejectEnum,
                                      ByVal lgScrollId As Integer, ByVal lgBranchId As Integer,
                                      Optional ByRef RejectId As Object = Nothing) As Boolean
        ' Only Supervisor and AuthorisationNode are handed on here. The authorisation time, module
        ' and loan-breakup settings are not copied, unlike in PassTrn. RejectId is passed through
        ' as given.
        Dim objTrn As New bDailyTransactions
        Try
            objTrn.Supervisor = Supervisor
            objTrn.AuthorisationNode = AuthorisationNode
            PassTransferBatch = objTrn.PassTransferBatch(OptionForAutho, lgScrollId, lgBranchId, RejectId)
            ErrorStr = objTrn.ErrorStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTransferBatch", g_modName)
        Finally
            objTrn = Nothing
        End Try
    End Function
End Class
