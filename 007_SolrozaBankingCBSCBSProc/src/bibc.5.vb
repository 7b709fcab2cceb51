' Validates and posts inward bill and cheque receipts for a branch, with recchequeby choosing the
' mode: 1 posts to the bills-control GL account, 2 goes through clearing against a drawee bank and
' branch, and 3 debits a party account. ChqRecValidate runs checks against the branch master, the
' clearing bank tables, the account and the cheque book. fPostAcEntriesForIBC writes the voucher
' legs and then the commission and postage vouchers. Both methods read the same shared properties
' (Acno, recamount, drawee fields, cheque number and date). They add "|"-separated messages to
' ErrorStr and wrap exceptions through LANVOVEXError.
Imports iCBSData.ClassData
Imports Solroza.Banking.CBS.BusinessLogic.BusinessResourceTableAdapters
Imports Solroza.Banking.CBS.CBSReports
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.ExceptionHandler
Imports Solroza.Banking.CBS.BusinessLogic
Partial Public Class bibc
    Inherits BusinessCommon


    ''' <summary>
    ''' Runs its checks in order and stops at the first failure, adding that failure's message to
    ''' ErrorStr and returning False. It returns True only if every check that applies to the
    ''' current recchequeby mode passes.
    ''' </summary>
    Private Function ChqRecValidate() As Boolean
        Dim pValidate As Boolean
        Dim mBookData As bAccounts
        Dim mObjChequeBook As bChequeBook
        Dim mObjClearingBanks As Object
        Dim mWorkingDate As Object
        Try
            mObjClearingBanks = ""
            mBookData = New bAccounts
            mObjChequeBook = New bChequeBook
            mBookData = New bAccounts
            mObjChequeBook = New bChequeBook
            pValidate = True
            ' Status 6 or 7 is rejected outright and adds two messages instead of one.
            If Status = 6 Or Status = 7 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0808") & "|"
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0809") & "|"
                pValidate = False : Exit Function
            End If

            ' mBranchMaster is not a local, so the loaded branch stays available after this
            ' method. Its CityCode keys the clearing lookups below, and its WorkingDate is the
            ' reference for the stale-cheque test.
            mBranchMaster = New bBranchMaster
            With mBranchMaster
                pValidate = .GetRecord(BranchCode)
                If Not pValidate Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0274") & "|"
                    pValidate = False : Exit Function
                End If

                mWorkingDate = .WorkingDate
                If .SystemLock Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0301") & "|"
                    pValidate = False : Exit Function
                End If
                If .MaintainanceMode Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0302") & "|"
                    pValidate = False : Exit Function
                End If
            End With


            ' Only modes 1 and 2 may leave Acno as zero. Mode 3, or any other value, must name an
            ' account.
            If recchequeby <> 1 AndAlso recchequeby <> 2 Then
                If Acno = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0810") & "|"
                    pValidate = False : Exit Function
                End If
            End If

            ' Drawee bank, branch and cheque number are required in every mode except 1 and 3.
            If recchequeby <> 1 AndAlso recchequeby <> 3 Then
                If draweebankcode = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0811") & "|"
                    pValidate = False : Exit Function
                End If

                If draweebranchcode = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0812") & "|"
                    pValidate = False : Exit Function
                End If

                If recchqddnumber = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0813") & "|"
                    pValidate = False : Exit Function
                End If
            End If

            ' draweebankcode is tested as a Boolean, so any nonzero code triggers the lookup and
            ' zero skips it. When IsDirectPartyChqReceAutho is set, neither the bank nor the
            ' branch is checked against the clearing tables.
            If Not IsDirectPartyChqReceAutho Then
                If draweebankcode Then
                    mObjClearingBanks = New bClearingBanks
                    With mObjClearingBanks
                        If Not .GetRecord(mBranchMaster.CityCode, draweebankcode) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0814") & "|"
                            pValidate = False : Exit Function
                        End If
                    End With
                End If

                mObjClearingBanks = Nothing
                ' Branch existence is checked within the same city and drawee bank, so a branch
                ' code valid only under another bank fails here.
                If draweebranchcode Then
                    mObjClearingBanks = New bClearingBranches
                    With mObjClearingBanks
                        If Not .GetRecord(mBranchMaster.CityCode, draweebankcode, draweebranchcode) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0815") & "|"
                            pValidate = False : Exit Function
                        End If
                    End With
                End If

            End If

            ' In mode 3, Acno is already known to be nonzero from the earlier check. A failed
            ' account GetRecord adds no error here. The cheque-book lookup runs only when the
            ' account's BaseType is above 1.
            If recchequeby <> 1 Then
                If recchequeby = 3 Then
                    If Acno <> 0 Then
                        With mBookData
                            If .GetRecord(Acno) Then
                                If Not mBookData.IsValidAccount() Then ErrorStr = ErrorStr & mBookData.ErrorStr : pValidate = False : Exit Function
                            End If
                        End With
                    End If
                    With mObjChequeBook
                        If mBookData.BaseType > 1 Then
                            If Not .GetRecordForTransaction(BranchCode, Acno, recchqddnumber, "") Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0816") & "|"
                                pValidate = False : Exit Function
                            End If
                        End If
                    End With
                ElseIf recchequeby = 2 Then
                    ' In mode 2 the cheque date is required, and the cheque counts as stale when
                    ' six months after its date falls on or before the working date. A cheque
                    ' dated exactly six months before the working date is rejected, and one dated
                    ' a day later passes.
                    If Not IsDateNull(recchqdddate) Then
                        If DateAdd(DateInterval.Month, 6, recchqdddate) <= mWorkingDate Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0817") & "|"
                            pValidate = False : Exit Function
                        End If
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0818") & "|"
                        pValidate = False : Exit Function
                    End If
                End If
            End If

            mBookData = Nothing
            mObjChequeBook = Nothing

        Catch ex As Exception
            ' Exceptions are wrapped with the method and module name and rethrown, so callers see
            ' an exception rather than False.
            Throw LANVOVEXError(ex, "ChqRecValidate", g_modName)
        End Try
        Return pValidate
    End Function

    Private Sub sPostClearingEntries()
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostClearingEntries", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the charges pattern list that bCommission produces for the given pattern id,
    ''' unchanged.
    ''' </summary>
    Private Function fGetCommiPostReturnList(ByVal pValueType As Solroza.Banking.CBS.Enums.EnumClass.ChargesPatternIdEnum) As DataTable
        Dim mCommission As bCommission
        Dim mFinalTable As DataTable
        Try
            mCommission = New bCommission
            mFinalTable = Nothing
            mCommission = New bCommission
            mFinalTable = mCommission.GetPatternList(pValueType)
            mCommission = Nothing
            Return mFinalTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCommiPostReturnList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts the ledger entries for one inward bill receipt and returns False on any lookup,
    ''' validation or insert failure. Entries are built on a late-bound object, so
    ''' bClearingTransactions and bDailyTransactions must both expose the members set here.
    ''' </summary>
    Private Function fPostAcEntriesForIBC(ByVal pWorkingDate) As Boolean
        Dim mBillsControl As bBillsControl
        Dim mIBCData As bClearingTransactions
        Dim mDaily As bDailyTransactions
        Dim mlngaaac As Long
        Dim IBCCtr As Integer
        Dim mIBCScrollID As Integer
        Dim mIBCBatchNumber As Integer
        Dim mInnerIBCData
        Dim mLocalAcno As Double
        Try
            mBillsControl = New bBillsControl
            mIBCData = New bClearingTransactions
            mDaily = New bDailyTransactions
            mBillsControl = New bBillsControl
            mIBCData = New bClearingTransactions
            mDaily = New bDailyTransactions
            fPostAcEntriesForIBC = True
            mLocalAcno = Acno

            ' The bills-control record for ibctype supplies the GL collection account (GlNo) and
            ' the commission and postage income accounts used below. Its GetRecord result is not
            ' checked.
            mBillsControl.GetRecord(ibctype)

            ' Mode 1 posts against the GL collection account instead of the party, and that
            ' account must exist.
            If recchequeby = 1 Then
                mLocalAcno = mBillsControl.GlNo
                With mDaily.Accounts
                    If .GetRecord(mLocalAcno) Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0819") & "|"
                        fPostAcEntriesForIBC = False : Exit Function
                    End If
                End With
            End If
            ' Mode 2 records a clearing transaction. Modes 1 and 3 write directly to daily
            ' transactions.
            If recchequeby = 2 Then
                mInnerIBCData = mIBCData
            Else
                mInnerIBCData = mDaily
            End If

            ' Forcing IBCCtr to 2 makes modes 1 and 2 take a single pass through the second-leg
            ' branch. Mode 3 makes two passes: leg 1 credits the GL collection account and leg 2
            ' debits the party account.
            For IBCCtr = 1 To 2
                If recchequeby = 1 Or recchequeby = 2 Then
                    IBCCtr = 2
                End If
                With mInnerIBCData
                    If recchequeby = 1 Then .CrDr = TransactionNatureEnum.Debit
                    If recchequeby = 2 Then .CrDr = TransactionNatureEnum.Credit
                    If recchequeby = 3 And IBCCtr = 1 Then .CrDr = TransactionNatureEnum.OtherBankBusinessCredit
                    If recchequeby = 3 And IBCCtr = 2 Then .CrDr = TransactionNatureEnum.OtherBankBusinessDebit
                    .TrnDate = pWorkingDate
                    .TrnType = 3
                    .VoucherTakenFrom = ModuleTypesEnum.Local_Shroff_E_Bills
                    .VoucherType = VoucherTypesEnum.Local_Shroff
                    ' For this bank nature, leg 1 and mode 1 post the net amount. For example,
                    ' recamount 1000, commission 50, rebate 10 and postage 5 give 1000 - (50 - 10)
                    ' - 5 = 955. Mode 3's party debit stays at the gross 1000.
                    If GetBankNature() = BankNatureEnum._AUCB_CBS_ Then
                        If IBCCtr = 1 Or recchequeby = 1 Then
                            .Amount = (recamount - (reccommission - rebateamount) - recpostage)
                        Else
                            .Amount = recamount
                        End If
                        If recchequeby = 3 And IBCCtr = 1 Then
                            If mBillsControl.commincomeplac > 0 Then .Amount = mInnerIBCData.Amount
                            If mBillsControl.postageincomeplac > 0 Then .Amount = mInnerIBCData.Amount
                        End If
                    Else
                        ' Because mInnerIBCData is the With target itself, the two deductions
                        ' stack. With both income accounts set, 1000 - 50 - 5 = 945 is credited on
                        ' leg 1.
                        .Amount = recamount
                        If recchequeby = 3 And IBCCtr = 1 Then
                            If mBillsControl.commincomeplac > 0 Then .Amount = (mInnerIBCData.Amount - reccommission)
                            If mBillsControl.postageincomeplac > 0 Then .Amount = (mInnerIBCData.Amount - recpostage)
                        End If
                    End If
                    ' Leg 1 reloads GlNo into mLocalAcno, and the charges call for mode 3 later
                    ' uses that value.
                    If IBCCtr = 1 Then
                        mLocalAcno = mBillsControl.GlNo
                        With mDaily.Accounts
                            If .GetRecord(mLocalAcno) Then
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0819") & "|"
                                fPostAcEntriesForIBC = False : Exit Function
                            End If
                        End With
                        .Acno = mLocalAcno
                        .Particulars = "Inward Bills Rec " & recchqddnumber & "CrDr = " & mInnerIBCData.CrDr & " Gl Collection Ac - " & mLocalAcno
                    Else
                        ' In mode 1, mLocalAcno already holds GlNo. Modes 2 and 3 post to the
                        ' party's Acno.
                        .Acno = If(recchequeby = 1, mLocalAcno, Acno)
                        ' The clearing entry's particulars pack branch, bill type, number and year
                        ' joined by "@".
                        If recchequeby = 2 Then
                            .Particulars = BranchCode & "@" & ibctype & "@" & ibcnumber & "@" & ibcyear
                        Else
                            .Particulars = "Inward Bills Rec " & recchqddnumber & "Party Debit " & Acno & " No: " & ibcnumber
                        End If
                    End If
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .ChequeNumber = recchqddnumber
                    .ChequeDate = recchqdddate
                    .Authorised = 1S
                    If recchequeby <> 2 Then .TrnProcessType = TransProcessEnum.IBC
                    .BranchCode = BranchCode
                    ' TrnType defaults to 3 above and is overridden to 2 for clearing and 1 for
                    ' the GL-only mode.
                    If recchequeby = 2 Then
                        .TrnType = 2
                        .ClgType = ClearingType
                        .ClgBranch = draweebranchcode
                        .BankCode = draweebankcode
                        .EntryNode = nodenumber
                    ElseIf recchequeby = 1 Then
                        .TrnType = 1
                    End If
                    ' A record that fails IsValid adds its own ErrorStr. An insert that fails
                    ' returns False without adding any message.
                    If .IsValid = True Then
                        .TrnAuto = 0 'T_Auto
                        ' mlngaaac keeps the posted account for the charges vouchers. It is never
                        ' set in mode 3, so it stays 0 there.
                        If recchequeby <> 3 Then mlngaaac = .AcNo
                        ' Scroll id and batch number start at 0. Each successful insert hands back
                        ' its values, which are carried into the next leg and the charges vouchers
                        ' so the later entries reuse them.
                        .ScrollId = mIBCScrollID
                        .TDBatchNumber = mIBCBatchNumber
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            mIBCScrollID = .ScrollId
                            mIBCBatchNumber = .TDBatchNumber
                        Else
                            Return False
                        End If
                    Else
                        ErrorStr = ErrorStr & .ErrorStr
                        fPostAcEntriesForIBC = False
                        Exit Function
                    End If

                End With
            Next
            ' For this bank nature, mode 2 posts no charges vouchers, mode 3 charges against the
            ' GL account in mLocalAcno, and other modes use mlngaaac. Every other bank nature
            ' always calls GenerateChargesVouchers with mlngaaac.
            If GetBankNature() = BankNatureEnum._AUCB_CBS_ Then
                If recchequeby <> 2 Then
                    If recchequeby = 3 Then
                        GenerateChargesVouchersAUCB(CLng(mLocalAcno), CLng(mBillsControl.commincomeplac), CLng(mBillsControl.postageincomeplac), pWorkingDate, mIBCScrollID, mIBCBatchNumber)
                    Else
                        GenerateChargesVouchersAUCB(mlngaaac, CLng(mBillsControl.commincomeplac), CLng(mBillsControl.postageincomeplac), pWorkingDate, mIBCScrollID, mIBCBatchNumber)
                    End If
                End If
            Else
                GenerateChargesVouchers(mlngaaac, CLng(mBillsControl.commincomeplac), CLng(mBillsControl.postageincomeplac), pWorkingDate, mIBCScrollID, mIBCBatchNumber)
            End If

            mBillsControl = Nothing
            mIBCData = Nothing
            mDaily = Nothing
            mInnerIBCData = Nothing
        Catch ex As Exception
            ' Exceptions are wrapped with the method and module name and rethrown, as elsewhere in
            ' the class.
            Throw LANVOVEXError(ex, "fPostAcEntriesForIBC", g_modName)
        End Try
    End Function

End Class
