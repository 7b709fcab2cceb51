' Posts the ledger entries for revalidating a draft and for issuing a duplicate DD or BC/PO,
' updates the pay-order record after a duplicate, hands out branch-wise remittance transfer
' numbers, and looks up an existing instrument together with its system-calculated charges.
' FetchDdDetails loads the original entry into the shared mTrnDailyMtlyTrans object, from the
' daily table or the monthly one depending on the instrument date. fPostAcEntriesForDupIssue and
' FetchBCDetails then reuse that object, so FetchDdDetails has to run before them. Each posting
' routine walks a fixed sequence of numbered entries and inserts only the ones that apply. After
' the commission or charge entries it calls AddRecToIncomeLekage, passing the SysCalculatedCharges
' figure that GetSysCalcCharges stores.
Imports Solroza.Banking.CBS.Enums
Imports iCBSBO = Solroza.Banking.CBS.BO
Imports Solroza.Banking.CBS.Data
Imports System.Resources
Imports CBSData = Solroza.Banking.CBS.Data.Functions

Partial Public Class bRemitTransaction
    Inherits BusinessCommon

#Region "Global Data Declaration"

#End Region

#Region " Function For Posting Revalidate Entries for Remittance "

    ''' <summary>
    ''' Builds at most two entries on a fresh bDailyTransactions object and returns False if any
    ''' insert fails. Errors are not rolled back here, so an earlier insert stays in place when a
    ''' later one fails. Exceptions are wrapped by LANVOVEXError and rethrown.
    ''' </summary>
    Private Function fPostAcEntriesForRevalidate() As Boolean
        'Posting Entries of the Revalidate are of two types
        'Type 1
        '       Debit to the customer A/c for recovery of Charges
        '       at the time of revalidation of DD
        'Type 2
        '       Credit to Banks Commission For DD/B.C. Revalidation Charges Cr

        Dim lDb As Boolean
        Dim DbGLAccNo As Double, DbAmount As Decimal

        Dim lTrnDaily As bDailyTransactions

        Try
            fPostAcEntriesForRevalidate = True

            lTrnDaily = New bDailyTransactions

            ' Iteration 1 is the customer debit and iteration 2 is the commission credit. lDb is
            ' cleared at the start of each pass, so an iteration that does not apply inserts
            ' nothing.
            For vLoopCounter As Int16 = 1 To 2

                lDb = False

                With lTrnDaily

                    Select Case vLoopCounter

                        Case 1 '1-Charges Debit / Cr On Revalidate

                            ' The customer is debited only when ChargeDebitBy is 1 and a positive
                            ' charge exists. With a charge of zero, neither entry is posted.
                            If (Me.ChargeDebitBy = 1) And (Me.ChargeAmount > 0) Then

                                lDb = True
                                DbGLAccNo = Me.DebitAcno
                                DbAmount = Me.ChargeAmount
                                .Particulars = CStr(DraftCode) & " : " & InstrumentAlpha & CStr(InstrumentNumber) & " : DD Revalue - DD Charges Dr"
                                ' This branch runs only when ChargeDebitBy is 1, so the IIf always
                                ' gives nature 6 here.
                                .CrDr = CType(IIf(ChargeDebitBy = 0, 4, 6), EnumClass.TransactionNatureEnum)

                                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.RemittanceModule
                                .VoucherType = EnumClass.VoucherTypesEnum.CashVoucher

                            End If

                        Case 2 '2-Bank Commission of DDBC, Credit

                            ' The credit entry does not check ChargeDebitBy. Whenever ChargeAmount
                            ' is positive it goes to the commission P&L account configured for
                            ' this branch, DD/BC type and draft code.
                            If Me.ChargeAmount > 0 Then

                                lDb = True
                                If mRemitPara.GetRecord(BranchCode, _
                                                    DDBCType, _
                                                    DraftCode) Then

                                    DbGLAccNo = mRemitPara.CommissionPLAC

                                Else

                                    ' If no remittance parameter row is found, lDb is reset to
                                    ' False and this entry is skipped. The Particulars and CrDr
                                    ' lines below still run on the object, but nothing is
                                    ' inserted.
                                    lDb = False
                                    DbGLAccNo = 0

                                End If

                                ' The Particulars begin with the commission GL account number. In
                                ' the debit entry they begin with the draft code.
                                .Particulars = CStr(DbGLAccNo) & " : " & InstrumentAlpha & CStr(InstrumentNumber) & " : DD Revalue - DD Charges Cr"
                                DbAmount = Me.ChargeAmount
                                ' With ChargeDebitBy 0 the nature is 1, and with 1 it is 3, so the
                                ' credit's nature follows who bears the charge.
                                .CrDr = CType(IIf(ChargeDebitBy = 0, 1, 3), EnumClass.TransactionNatureEnum)

                                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.RemittanceModule
                                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher

                            End If


                    End Select

                    If lDb = True Then

                        .TrnAuto = 0
                        ' TrnType uses the same 0→1, otherwise→3 mapping for both iterations. For
                        ' example, ChargeDebitBy = 1 gives TrnType 3 on the debit and on the
                        ' credit.
                        .TrnType = CType(IIf(Me.ChargeDebitBy = 0, 1, 3), Short)  'Dr/Cr For Charges
                        .AcNo = DbGLAccNo
                        ' The working date is concatenated with a trailing space, so TrnDate
                        ' receives a string. vWorkingDate must already be set, for example by
                        ' FetchDdDetails.
                        .TrnDate = Me.vWorkingDate & Space(1)
                        .Amount = DbAmount
                        .OperatorID = Me.OperatorID
                        .Supervisor = Me.Supervisor
                        .EntryTime = TimeOfDay

                        ' The instrument details go to lTrnDaily.RemitDetails, the same object
                        ' that is inserted below.
                        With lTrnDaily.RemitDetails
                            .InstrumentAlpha = Me.InstrumentAlpha
                            .InstrumentNumber = Me.InstrumentNumber
                            If Me.DDBCType = EnumClass.RemittanceParam.BC Then
                                .SUBTRCODE = "BC"
                            Else
                                .SUBTRCODE = "DD"
                            End If
                            .Favouring = Me.Favouring
                        End With

                        .Authorised = 1
                        .BranchCode = BranchCode
                        .TrnProcessType = EnumClass.TransProcessEnum.Remittance

                        ' Only the commission credit (iteration 2) is recorded for income leakage.
                        ' It is recorded only after a successful insert, so TrnAuto and TrnDate
                        ' are those of the posted row.
                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then

                            If vLoopCounter = 2 Then
                                Call AddRecToIncomeLekage(2, BranchCode, .TrnDate, .TrnAuto, DebitAcno, DbGLAccNo, .CrDr, .Particulars, 33, SysPattern, SysSubPattern, SysCalculatedCharges, ChargeAmount, Amount, 0)
                            End If
                        Else
                            fPostAcEntriesForRevalidate = False
                        End If

                    End If

                End With

            Next vLoopCounter

            lTrnDaily = Nothing

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "fPostAcEntriesForRevalidate", gModuleName)
        End Try

    End Function

#End Region

#Region " Functions For Posting Duplicate DD Issue Entries "

    ''' <summary>
    ''' Posts up to four entries on the shared mTrnDailyMtlyTrans object loaded by FetchDdDetails:
    ''' new draft credit, old draft debit, commission credit and customer charge debit. Because that
    ''' object is reused, any field set in one iteration (DenominationFlag, CashierAuto,
    ''' SystemGenerated, RemitDetails) carries into the later ones unless it is overwritten.
    ''' </summary>
    Private Function fPostAcEntriesForDupIssue() As Boolean

        Dim DbGLAccNo As Double, DbAmount As Decimal

        Try

            'TRN_REMIT_DETAILS
            '    Main Details

            fPostAcEntriesForDupIssue = True

            ' Clears the print and status fields once before the loop, so every entry inserted
            ' from this object carries the reset values. Val turns a non-numeric signature code
            ' into 0.
            With Me.mTrnDailyMtlyTrans.RemitDetails
                .AuthoriseSign1 = CType(Val(Me.Sign1), Integer)
                .AuthoriseSign2 = CType(Val(Me.Sign2), Integer)
                .DupInstrumentAlpha = ""
                .DupInstrumentNumber = 0
                .DupInstrumentStatus = 0
                .PrintedBy = 0
                .PrintedFromNode = 0
                .PrintStatus = 0
                .InstrumentStatus = 0

            End With

            For vLoopCounter As Int16 = 1 To 4

                Dim lDb As Boolean = False

                'TRN_DAILY
                'same for all entries

                With Me.mTrnDailyMtlyTrans

                    Select Case vLoopCounter

                        Case 1 '1 - DD Cr for DD Revenue 

                            lDb = True
                            ' The new draft code is the account that receives the credit. The
                            ' RemitDetails duplicate fields are filled only on this entry and
                            ' point back to the original instrument.
                            DbGLAccNo = Me.NewDraftCode
                            DbAmount = Me.Amount
                            .CrDr = EnumClass.TransactionNatureEnum.Credit
                            .TrnAuto = 0

                            .RemitDetails.DupInstrumentAlpha = Trim(InstrumentAlpha)
                            .RemitDetails.DupInstrumentNumber = InstrumentNumber
                            .RemitDetails.DupInstrumentStatus = 1

                            If DDBCType = EnumClass.RemittanceParam.BC Then
                                .Particulars = InstrumentAlpha & CStr(InstrumentNumber) & " : Duplicate BC/PO Issue "
                                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.POBC
                                .VoucherType = EnumClass.VoucherTypesEnum.ClearingVoucher

                            Else
                                .Particulars = InstrumentAlpha & CStr(InstrumentNumber) & " : Duplicate DD Issue against old " & InstrumentAlpha & "-" & CStr(InstrumentNumber)
                                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.DDIssue
                                .VoucherType = EnumClass.VoucherTypesEnum.CashVoucher

                            End If

                        Case 2 '2 - DD Cancel for Opposite Entry for the above 1st entry

                            lDb = True
                            ' The duplicate link set in entry 1 is cleared, so the reversing debit
                            ' on the old draft code is stored without it.
                            .RemitDetails.DupInstrumentAlpha = ""
                            .RemitDetails.DupInstrumentNumber = 0
                            .RemitDetails.DupInstrumentStatus = 0

                            DbGLAccNo = Me.DraftCode
                            DbAmount = Me.Amount
                            .CrDr = EnumClass.TransactionNatureEnum.Debit

                            If Me.DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                                ' .TrnAuto here is whatever value the entry-1 insert left on the
                                ' shared object, since it was reset to 0 before that insert.
                                .Particulars = InstrumentAlpha & CStr(InstrumentNumber) & " : Duplicate DD ISSUE against new Auto " & .TrnAuto
                                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.DDIssue
                                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher

                            ElseIf Me.DDBCType = EnumClass.RemittanceParam.BC Then
                                ' For BC, the payee comes from the PayOrderDetails loaded by
                                ' FetchBCDetails. This shows the order of calls the caller must
                                ' follow.
                                .RemitDetails.Favouring = .PayOrderDetails.Favouring
                                .Particulars = InstrumentAlpha & CStr(InstrumentNumber) & " : Duplicate BC/PO ISSUE"
                                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.POBC
                                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher

                            End If

                        Case 3 '3 - Commission Cr for the Duplicate Issue

                            If Me.ChargeAmount > 0 Then

                                lDb = True
                                ' The commission account is looked up by the DDBC string ("DD" or
                                ' "BC"), while the Particulars below branch on DDBCType.
                                If Me.DDBC = "DD" Then
                                    If mRemitPara.GetRecord(BranchCode, EnumClass.RemittanceParam.DemandDraft, DraftCode) Then
                                        DbGLAccNo = mRemitPara.CommissionPLAC
                                    Else
                                        ' lDb stays True, but DbGLAccNo becomes 0. Because the
                                        ' insert guard also requires a positive account, the
                                        ' commission entry is still skipped when no parameter row
                                        ' exists.
                                        lDb = True
                                        DbGLAccNo = 0
                                    End If
                                ElseIf Me.DDBC = "BC" Then
                                    If mRemitPara.GetRecord(BranchCode, EnumClass.RemittanceParam.BC, DraftCode) Then
                                        DbGLAccNo = mRemitPara.CommissionPLAC
                                    Else
                                        lDb = True
                                        DbGLAccNo = 0
                                    End If
                                End If

                                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher

                                If DDBCType = EnumClass.RemittanceParam.BC Then
                                    .Particulars = CStr(Me.DraftCode) & " : " & InstrumentAlpha & CStr(InstrumentNumber) & " : BC Duplicate - BC Charges Cr"
                                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.POBC
                                Else
                                    .Particulars = CStr(Me.DraftCode) & " : " & InstrumentAlpha & CStr(InstrumentNumber) & " : DD Duplicate - DD Charges Cr"
                                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.DDIssue
                                End If
                                DbAmount = Me.ChargeAmount
                                .CrDr = CType(IIf(ChargeDebitBy = 0, 1, 3), EnumClass.TransactionNatureEnum)
                                .SystemGenerated = 1
                                .DenominationFlag = 0 'By Deafult Non-Denominated Transaction
                                ' A positive CashierAuto marks the entry as denominated and links
                                ' it to that cashier record. Otherwise the flag remains 0.
                                If Me.CashierAuto > 0 Then
                                    .DenominationFlag = 1
                                    .CashierAuto = Me.CashierAuto
                                End If

                            End If

                        Case 4 ''4-Customer A/c Dr, Debit To The Customer A/c for The Dd Charges

                            ' As in revalidation, the customer is debited only when ChargeDebitBy
                            ' is 1. Because of that condition, the IIf below always gives nature
                            ' 6.
                            If (Me.ChargeDebitBy = 1) And (Me.ChargeAmount > 0) Then

                                lDb = True
                                DbGLAccNo = Me.DebitAcno
                                DbAmount = Me.ChargeAmount
                                .CrDr = CType(IIf(ChargeDebitBy = 0, 4, 6), EnumClass.TransactionNatureEnum)
                                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher
                                If DDBCType = EnumClass.RemittanceParam.BC Then
                                    .Particulars = InstrumentAlpha & CStr(InstrumentNumber) & " : Duplicate Charges Dr - PO"
                                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.POBC
                                Else
                                    .Particulars = InstrumentAlpha & CStr(InstrumentNumber) & " : Duplicate Charges Dr - DD"
                                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.DDIssue
                                End If
                                .SystemGenerated = 1
                                .DenominationFlag = 0 'By Default Non-Denominated Transaction
                                If Me.CashierAuto > 0 Then
                                    .DenominationFlag = 1
                                    .CashierAuto = Me.CashierAuto
                                End If

                            End If

                    End Select

                    ' An entry is posted only when its case applied and it resolved to a positive
                    ' account. A zero account from a failed parameter lookup drops the entry
                    ' without marking the function as failed.
                    If lDb = True And DbGLAccNo > 0 Then

                        .TrnAuto = 0
                        .TrnType = CType(IIf(Me.ChargeDebitBy = 0, 1, 3), Short)  'Dr/Cr For Charges
                        .AcNo = DbGLAccNo
                        .TrnDate = Me.vWorkingDate & Space(1)
                        .Amount = DbAmount
                        .OperatorID = Me.OperatorID
                        .Supervisor = Me.Supervisor
                        .EntryTime = TimeOfDay

                        'TRN_REMIT_DETAILS
                        '    Main Details
                        With mTrnDailyMtlyTrans.RemitDetails
                            .InstrumentAlpha = Me.InstrumentAlpha
                            .InstrumentNumber = Me.InstrumentNumber
                            ' SUBTRCODE is taken directly from the DDBC string here. The
                            ' revalidation routine instead derives it from DDBCType.
                            .SUBTRCODE = Me.DDBC
                            .Favouring = Me.Favouring
                        End With

                        .Authorised = 1
                        .BranchCode = BranchCode
                        .TrnProcessType = EnumClass.TransProcessEnum.Remittance

                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then

                            'Updation In Commission and Charges Paid Amount Entry for Income Lekage 
                            If vLoopCounter = 3 And ChargeAmount > 0 Then

                                Call AddRecToIncomeLekage(2, mvarBranchCode, .TrnDate, .TrnAuto, DebitAcno, .AcNo, .CrDr, .Particulars, 32, SysPattern, SysSubPattern, SysCalculatedCharges, ChargeAmount, Amount, 0)

                            ElseIf vLoopCounter = 4 And ChargeAmount > 0 And ChargeDebitBy = 1 Then

                                Call AddRecToIncomeLekage(2, mvarBranchCode, .TrnDate, .TrnAuto, DebitAcno, .AcNo, .CrDr, .Particulars, 32, SysPattern, SysSubPattern, SysCalculatedCharges, ChargeAmount, Amount, 0)

                            End If

                            'In case of BCs
                            If (vLoopCounter = 1) And (DDBCType = EnumClass.RemittanceParam.BC) Then
                            End If
                        Else
                            ' A failed insert sets the result to False but does not stop the loop,
                            ' so the remaining entries are still attempted.
                            fPostAcEntriesForDupIssue = False
                        End If

                    End If

                End With
            Next

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "fPostAcEntriesForDupIssue", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Finds the BC pay-order row for the current instrument and rewrites it with the new draft
    ''' code as account, pAuto as auto number, and current amount, signatures, crossing, commission
    ''' and payee. Its status and print status are reset to 0.
    ''' </summary>
    Private Function UpdatePayOrderOnDuplicate(ByVal pAuto As Integer) As Boolean

        Dim blnResult As Boolean
        Dim bTrns As New bPayOrderTransactions
        Dim objpay As New bTrnRemitDetails
        Dim lPayOrderAuto As Integer

        Try


            ' If the instrument is not found, lPayOrderAuto stays 0 and the GetRecord below is
            ' attempted with that value.
            If objpay.fGetRecordOnDDPONo(BranchCode, InstrumentAlpha, CStr(InstrumentNumber), InstrumentDate, EnumClass.RemittanceParam.BC) Then
                lPayOrderAuto = objpay.AutoID
            End If

            With bTrns
                ' When GetRecord finds nothing, no update is made and the function still returns
                ' True.
                If .GetRecord(lPayOrderAuto, (InstrumentDate), (BranchCode)) Then
                    .Acno = NewDraftCode
                    .BranchCode = BranchCode
                    .Auto_Renamed = pAuto
                    .TrnDate = TrnDate
                    .Amount = Amount
                    .Operator_Renamed = OperatorID
                    .Supervisor = Supervisor
                    .Favouring = Favouring
                    .AuthoSign1 = CType(Val(Me.Sign1), Integer)
                    .AuthoSign2 = CType(Val(Me.Sign2), Integer)
                    .CrossingMarking = Crossing
                    .Commission = ChargeAmount
                    .AccountParticular = Particulars
                    .Favouring = Favouring
                    .Status = 0
                    .PrintedStatus = 0
                    blnResult = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    ' A failed update appends a resource message to ErrorStr and throws. The catch
                    ' block wraps that exception, so the caller receives an exception rather than
                    ' False.
                    If Not blnResult Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1317") & vbCrLf
                        Throw New Exception("PayOrder Details Insert Error")
                    End If
                End If
            End With

            UpdatePayOrderOnDuplicate = True

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdatePayOrderOnDuplicate", gModuleName)
        End Try

    End Function
#End Region

#Region " Functions for Validate Remittance Entries "

    ''' <summary>
    ''' Reserves the next remittance transfer number for a branch by reading, incrementing and
    ''' saving LastRemitTransNo in the branch master. If the branch is missing or the save fails, it
    ''' returns -1.
    ''' </summary>
    Private Function fGetLastRemitTransNo(ByVal pBranchCode As Integer) As Double
        'Function for Get and Update Bnachwise Last Remitance Transfer No. in Branch Master
        Dim lObjBranch As bBranchMaster      'Declaration of Objec of Branch Master Class
        Dim lLastBillTransNo As Double       'Temp Variable
        Dim lResult As Boolean

        Try

            'Creation of Instance of Branch Master Class
            lObjBranch = New bBranchMaster

            With lObjBranch

                'Fetch Record of the Perticular Branch 
                If .GetRecord(pBranchCode) Then

                    'Get the Last Main Code 
                    lLastBillTransNo = IIf(IsDBNull(.LastRemitTransNo), 0, .LastRemitTransNo) + 1

                    'Update In Branch Master Table 
                    .LastRemitTransNo = lLastBillTransNo
                    lResult = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                    If lResult = True Then
                        fGetLastRemitTransNo = lLastBillTransNo
                    Else
                        ' The number is returned only after the incremented value has been written
                        ' back. The caller must treat -1 as failure, because no number was
                        ' reserved.
                        fGetLastRemitTransNo = -1
                    End If

                Else
                    fGetLastRemitTransNo = -1
                End If

            End With

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "fGetLastRemitTransNo", gModuleName)

        Finally
            'Releasing The Resources
            lObjBranch = Nothing

        End Try
    End Function


    ''' <summary>
    ''' Finds the instrument's remittance row by branch, alpha, number, date and type, then loads
    ''' its full transaction into mTrnDailyMtlyTrans. On failure it appends to ErrorStr and returns
    ''' False.
    ''' </summary>
    Public Function FetchDdDetails(ByVal pBranchCode As Integer, _
                                   ByVal pInstAlpha As String, _
                                   ByVal pInstNo As String, _
                                   ByVal pInstDate As Object, _
                                   ByVal pRemitCancelType As EnumClass.RemittanceParam) As Boolean

        'Function for Fetch the Remit Details for Daily TRansaction and for Mounthly Transaction
        Dim lobjTrnRemitDetails As bTrnRemitDetails
        Dim lresult As Boolean

        Try

            lobjTrnRemitDetails = New bTrnRemitDetails
            ' The branch working date decides where to read. An instrument dated today is fetched
            ' from the daily transactions, and an older one from the monthly store.
            vWorkingDate = FetchWorkingDate(pBranchCode)
            FetchDdDetails = True
            If vWorkingDate = CDate(pInstDate) Then
                mTrnDailyMtlyTrans = New bDailyTransactions
            Else
                mTrnDailyMtlyTrans = New bDailyTransactions
            End If

            If lobjTrnRemitDetails.fGetRecordOnDDPONo(pBranchCode, pInstAlpha, pInstNo, pInstDate, pRemitCancelType) Then

                ' Favouring is copied as soon as the remittance row is found, even if the
                ' transaction lookup below fails.
                Favouring = lobjTrnRemitDetails.Favouring

                If vWorkingDate = CDate(pInstDate) Then
                    lresult = mTrnDailyMtlyTrans.GetRecord(lobjTrnRemitDetails.BranchCode, pInstDate, lobjTrnRemitDetails.AutoID, Nothing, Nothing)
                Else
                    lresult = mTrnDailyMtlyTrans.GetRecordFromMonthly(lobjTrnRemitDetails.BranchCode, pInstDate, lobjTrnRemitDetails.AutoID, "", Nothing, False)
                End If
                If Not lresult Then
                    ' On a failed transaction lookup, the transaction object's own ErrorStr is
                    ' appended to this object's ErrorStr.
                    Me.ErrorStr = Me.ErrorStr & mTrnDailyMtlyTrans.ErrorStr
                    FetchDdDetails = False
                End If
            Else
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1318") & vbCrLf
                FetchDdDetails = False
            End If

            lobjTrnRemitDetails = Nothing

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "FetchDdDetails", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Loads the pay-order details into the PayOrderDetails already held by mTrnDailyMtlyTrans, and
    ''' returns the lookup result. Because it uses that object, FetchDdDetails must have created it
    ''' first. pInstNo must be numeric for CInt to succeed.
    ''' </summary>
    Public Function FetchBCDetails(ByVal pBranchCode As Integer, _
                                   ByVal pBCAcNo As Double, _
                                   ByVal pInstNo As String, _
                                   ByVal pInstDate As Object, _
                                   ByVal pRemitCancelType As EnumClass.RemittanceParam) As Boolean
        Try
            FetchBCDetails = mTrnDailyMtlyTrans.PayOrderDetails.GetRecordForTrans(pBranchCode, pBCAcNo, pInstDate, CInt(pInstNo))
            ' Favouring is taken from PayOrderDetails whether or not the lookup succeeded.
            Favouring = mTrnDailyMtlyTrans.PayOrderDetails.Favouring

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "FetchBCDetails", gModuleName)
        End Try
    End Function


    Public Function ImportDDFileOfConstBk(ByVal pFileName As String) As Boolean

        Dim lResult As Boolean

        Try
            lResult = False
            Return lResult

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "ImportDDFileOfConstBk", gModuleName)

        End Try

    End Function


    Private Function AddDuplicateDD() As Boolean

        Try

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "AddDuplicateDD", gModuleName)
        End Try

    End Function

#End Region

#Region "Functions Related To DD"
    ''' <summary>
    ''' Calculates the system charge for the given draft amount under the given charge pattern and
    ''' sub-pattern. It creates the shared calculator the first time it is needed.
    ''' </summary>
    Public Function GetSysCalcCharges(ByVal pAcNo As Double, ByVal pChargesNo As EnumCharges.ChargesEnum, ByVal pDraftAmount As Decimal, ByVal pChgPattern As String, ByVal pChgSubPattern As String) As Decimal
        Dim lSystemCharges As Decimal             'Temp Variable 
        Dim lCustID As Double                 'Temp Variable
        Dim vCustID As Double                 'Temp Variable
        Dim lBranchCode As Integer                   'Temp Variable
        Dim vTrnDate As Object

        Try
            If mChargesCal Is Nothing Then
                mChargesCal = New bChargeCalc
            End If

            If pAcNo = 0 Then
                lBranchCode = Me.BranchCode
            Else
                lBranchCode = CInt(Val(Mid(CStr(pAcNo), 1, 4)))
            End If
            vTrnDate = FetchWorkingDate(0)
            vCustID = lCustID

            ' The draft amount is passed in both amount positions, and the customer ID argument is
            ' the unassigned lCustID, which is 0.
            lSystemCharges = mChargesCal.GetRunTimeChgForPatternSubPattern(pAcNo, pChargesNo, pChgPattern, pChgSubPattern, lCustID, pDraftAmount, pDraftAmount, 0, False, False, 0, 0, "", "", 0, False, 0, 0)
            ' The result is also stored in SysCalculatedCharges, which both posting routines pass
            ' to AddRecToIncomeLekage. For that reason this call must come before posting.
            SysCalculatedCharges = lSystemCharges

            Return lSystemCharges
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetSysCalcCharges", gModuleName)
        End Try
    End Function

#End Region

End Class
