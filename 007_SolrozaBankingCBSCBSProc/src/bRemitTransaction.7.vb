' Posts the ledger entries that accompany remittance instrument operations: service charges for
' cancellation, revalidation or duplicate drafts, and a four-leg reversal of a draft payable
' across branches. It also provides a lookup of a charges description, a lookup of the latest
' instrument record and a service tax log. Charge posting reads shared class properties such as
' BranchCode, DebitAcno, ChargeAmount and OperationType. It writes through the shared
' mTrnDailyMtlyTrans record, appending each posted voucher to strVoucherStr and each failure to
' ErrorStr. The reversal voucher fills one bDailyTransactions object for each leg in turn and
' passes it to sSaveDailyTrn, which stamps the common system fields and inserts it. Every member
' wraps exceptions with LANVOVEXError and rethrows them.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges
Partial Public Class bRemitTransaction : Inherits BusinessCommon


    '~MEMBER VARIABLES

    '~LOCAL VARIABLES

    '~GLOBAL VARIABLES

    Private Function PostAcEntryForChg(ByVal pChgNo As ChargesEnum) As Boolean
        '---------------------------------------------------------------------------
        'PostAcEntryForChg: It posts entry in transaction table and updates the
        'account balance in particular account against the defined charges
        '---------------------------------------------------------------------------

        Dim intVchType As Integer
        Dim lngChgsAccount As Double
        Try

            ' Starts as True, so a call that finds no charges account or no charge posts nothing
            ' and still reports success; each failure path below sets it False before leaving.
            PostAcEntryForChg = True
            ' Creates the charge calculator on first use and keeps it in mChargesCal for later
            ' calls.
            If mChargesCal Is Nothing Then mChargesCal = New bChargeCalc
            ' With no party account, or with ChargeDebitBy at 0, the profit-and-loss account is
            ' looked up by draft code and branch; otherwise it is looked up from DebitAcno with
            ' branch 0.
            If DebitAcno = 0 Or ChargeDebitBy = 0 Then
                lngChgsAccount = mChargesCal.GetPlAcNoForChg(pChgNo, DraftCode, BranchCode)
            Else
                lngChgsAccount = mChargesCal.GetPlAcNoForChg(pChgNo, DebitAcno, 0)
            End If

            ' A missing account (0) or a zero or negative charge skips posting entirely.
            If lngChgsAccount > 0 AndAlso ChargeAmount > 0 Then
                With mTrnDailyMtlyTrans
                    .AcNo = lngChgsAccount 'charges account number
                    .DepositNumber = 0
                    ' The operation type sets both the narration and intVchType, but intVchType
                    ' only feeds the income leakage record; the voucher itself is stamped with
                    ' type 25 below. For any other operation type the narration keeps whatever the
                    ' shared record already held, and intVchType stays 0.
                    If OperationType = RemitTransOperationType.Cancellation Then
                        .Particulars = "Charges Against Cancelation " + InstrumentAlpha + "/" + CStr(InstrumentNumber)
                        intVchType = VoucherTypesEnum.ServiceChargesRemCancel
                    ElseIf OperationType = RemitTransOperationType.Revalidation Then
                        .Particulars = "Charges Against Revalidation " + InstrumentAlpha + "/" + CStr(InstrumentNumber)
                        intVchType = VoucherTypesEnum.ServiceChargesRemRevalidat
                    ElseIf OperationType = RemitTransOperationType.DuplicateDraft Then
                        .Particulars = "Charges Against Duplication " + InstrumentAlpha + "/" + CStr(InstrumentNumber)
                        intVchType = VoucherTypesEnum.ServiceChargesRemDuplicate
                    End If
                    .Amount = ChargeAmount
                    .TrnDate = FetchWorkingDate(BranchCode)
                    .ValueDate = .TrnDate
                    ' With no party account the charge is taken in cash and the charges entry is a
                    ' credit; with a party account it becomes a transfer, the charges entry is
                    ' marked debit, and a party leg follows.
                    If DebitAcno = 0 Then
                        .CrDr = TransactionNatureEnum.Credit
                        .TrnType = TransActionTypeEnum.Cash
                    Else
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnType = TransActionTypeEnum.Transfer
                    End If
                    .TokenID = TokenNo
                    .VoucherTakenFrom = ModuleTypesEnum.dtCashInstruments
                    .VoucherType = 25
                    .BranchCode = BranchCode
                    .OperatorID = OperatorID
                    .EntryTime = TimeOfDay
                    .AuthorisationTime = Now
                    .Authorised = 1
                    .SystemGenerated = AccNatureEnum.anSystem
                    .DenominationFlag = 0
                    ' A positive CashierAuto ties the entry to that cashier and turns on the
                    ' denomination flag; otherwise the flag stays 0.
                    If CashierAuto > 0 Then
                        .DenominationFlag = 1
                        .CashierAuto = CashierAuto
                    End If
                    .TrnProcessType = EnumClass.TransProcessEnum.SystemProcess
                    If .IsValid Then
                        If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Immediate) Then
                            PostAcEntryForChg = False
                            Exit Function
                        Else
                            ' Appends "TrnAuto : AcNo   Amount" followed by Cr or Dr and a "|"
                            ' separator. CrDr values below 4 are labelled Cr and all others Dr.
                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < 4, "Cr", "Dr") & "|"
                        End If
                        If DebitAcno = 0 Then
                            '' charges only created on cash instrument created
                        Else
                            ' The party leg reuses the same record object, so fields not
                            ' reassigned here, such as TokenID, keep the values from the charges
                            ' entry. Its CrDr of 6 is labelled Dr under the rule above.
                            .AcNo = DebitAcno 'party account number
                            .DepositNumber = 0
                            .CrDr = 6
                            If OperationType = RemitTransOperationType.Cancellation Then
                                .Particulars = "Charges Against Cancelation " + InstrumentAlpha + "/" + CStr(InstrumentNumber)
                            ElseIf OperationType = RemitTransOperationType.Revalidation Then
                                .Particulars = "Charges Against Revalidation " + InstrumentAlpha + "/" + CStr(InstrumentNumber)
                            ElseIf OperationType = RemitTransOperationType.DuplicateDraft Then
                                .Particulars = "Charges Against Duplication " + InstrumentAlpha + "/" + CStr(InstrumentNumber)
                            End If
                            .Amount = ChargeAmount
                            .TrnDate = FetchWorkingDate(BranchCode)
                            .ValueDate = .TrnDate
                            .TrnType = TransActionTypeEnum.Transfer
                            .VoucherTakenFrom = ModuleTypesEnum.dtCashInstruments
                            ' Unlike the charges leg, which uses the literal type 25, this leg
                            ' uses the bothVchAllowed voucher type.
                            .VoucherType = VoucherTypesEnum.bothVchAllowed
                            .BranchCode = BranchCode
                            .OperatorID = OperatorID
                            .EntryTime = TimeOfDay
                            .AuthorisationTime = Now
                            .Authorised = 1
                            .SystemGenerated = AccNatureEnum.anSystem
                            .DenominationFlag = 0
                            If CashierAuto > 0 Then
                                .DenominationFlag = 1
                                .CashierAuto = CashierAuto
                            End If
                            .TrnProcessType = EnumClass.TransProcessEnum.SystemProcess
                            .ChequeNumber = 0
                            If .IsValid Then
                                If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Immediate) Then
                                    PostAcEntryForChg = False
                                    ErrorStr = ErrorStr & .ErrorStr
                                    Exit Function
                                Else
                                    strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < 4, "Cr", "Dr") & "|"
                                End If
                            Else
                                PostAcEntryForChg = False
                                ErrorStr = ErrorStr & .ErrorStr
                                Exit Function
                            End If
                        End If
                    Else
                        PostAcEntryForChg = False
                        ErrorStr = ErrorStr & .ErrorStr
                        Exit Function
                    End If

                    ' post account entry for income lekage
                    If PostAcEntryForChg Then
                        ' Runs only when every posting succeeded, since each failure exits
                        ' earlier. It records the date, TrnAuto, CrDr and narration of the last
                        ' entry written: the party leg when DebitAcno is nonzero, otherwise the
                        ' charges leg. It also passes the system pattern, sub pattern,
                        ' system-calculated charge, charged amount and instrument Amount.
                        AddRecToIncomeLekage(IncomeLekageCategory.ChargesSaved, BranchCode, .TrnDate, .TrnAuto, DebitAcno, lngChgsAccount, .CrDr, .Particulars, intVchType, SysPattern, SysSubPattern, SysCalculatedCharges, ChargeAmount, Amount, 0)
                    End If
                End With
            End If
        Catch exp As Exception
            ' Wraps any exception with the method name and module before rethrowing, so callers
            ' get the error rather than a False result.
            Throw LANVOVEXError(exp, "PostAcEntryForChg", gModuleName)
        End Try
    End Function 'OLD NAME: PostAcEntryForChg

    ''' <summary>
    ''' Returns the description of a charges pattern and sub pattern pair. Blank or whitespace-only
    ''' arguments fall back to SysPattern and SysSubPattern, so a call with no arguments describes
    ''' the pattern already applied to this transaction. An unknown pair yields an empty string
    ''' rather than an error.
    ''' </summary>
    Private Function getChargesDesc(Optional ByVal pChgPattern As String = "", Optional ByVal pChgSubPattern As String = "") As String
        '---------------------------------------------------------------------------------------------------------
        'getChargesDesc: It returns the description of the charges pattern and sub pattern passed as parameters
        '---------------------------------------------------------------------------------------------------------

        Dim objChgPattrn As bChargesSubPattern
        Try

            objChgPattrn = New bChargesSubPattern
            If Trim(pChgPattern) = "" Then pChgPattern = SysPattern
            If Trim(pChgSubPattern) = "" Then pChgSubPattern = SysSubPattern
            If objChgPattrn.GetRecord(pChgPattern, pChgSubPattern) Then
                getChargesDesc = objChgPattrn.Description
            Else
                getChargesDesc = ""
                Exit Function
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "getChargesDesc", gModuleName)
        End Try
    End Function 'OLD NAME: getChargesDesc

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for the given instrument series, number and
    ''' remittance parameter. With no rows it returns False without calling FillProperties, so the
    ''' properties are not refreshed. Otherwise it calls FillProperties on the loaded rsMain and
    ''' returns True.
    ''' </summary>
    Public Function GetLatestRecordByInstAlphaNum(ByVal pInstAlpha As String, ByVal pInstNo As Double, ByVal pRemitCancelType As EnumClass.RemittanceParam) As Boolean
        '---------------------------------------------------------------------------------------------
        'GetLatestRecordByInstAlphaNum: It returns the latest row of the table, that for particular 
        'instrument type and instrument number fro cash/clearing modules
        '---------------------------------------------------------------------------------------------

        Dim robjRemitData As dRemitTransaction
        Try

            robjRemitData = New dRemitTransaction
            rsMain = robjRemitData.GetLatestRecordByInstAlphaNum(pInstAlpha, pInstNo, pRemitCancelType)
            If rsMain.Rows.Count = 0 Then
                GetLatestRecordByInstAlphaNum = False
            Else
                FillProperties()
                GetLatestRecordByInstAlphaNum = True
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetLatestRecordByInstAlphaNum", gModuleName)
        End Try
    End Function 'OLD NAME: GetLatestRecordByInstAlphaNum

    ''' <summary>
    ''' Writes one service tax log row per record in CalcServiceTaxVchInfo. Each row is tagged with
    ''' the branch, transaction date, batch number, amount, draft code and operator taken from the
    ''' class's member fields.
    ''' </summary>
    Private Function ApplyServiceTaxLog(ByVal pUpdateMode As EnumClass.DataUpdateEnum) As Boolean
        '----------------------------------------------------------------------
        'ApplyServiceTaxLog: It updates log for service tax applied/calculated
        '----------------------------------------------------------------------

        Dim i As Short
        Dim arrCalcServTaxBreakup, arrSTaxVchInfo
        Dim objServTaxApplyLog As bSTaxApplyLog
        Dim robjServTaxApplyLogData As dSTaxApplyLog
        Try
            objServTaxApplyLog = New bSTaxApplyLog
            arrCalcServTaxBreakup = Split(CalcServiceTaxVchInfo, "|")
            ' The loop stops one short of the last element, so the string is expected to end with
            ' "|". For example, "a|b|" splits into three elements (UBound 2), and the loop handles
            ' indices 0 and 1, skipping the empty tail. A string with no "|" at all logs nothing.
            For i = 0 To UBound(arrCalcServTaxBreakup) - 1
                ' Each record needs six "^" fields in the order ChargesType, PatternNo, TaxCode,
                ' Charges, LedgerCode, PLAcNo. Fewer fields raise an index error, which is
                ' rethrown through LANVOVEXError. Val turns non-numeric text into 0.
                arrSTaxVchInfo = Split(arrCalcServTaxBreakup(i), "^")
                ' The same log object is refilled for every record. The insert result is not
                ' checked, so a failed row does not stop the remaining ones.
                With objServTaxApplyLog
                    .BranchCode = mvarBranchCode
                    .RefDate = mvarTrnDate
                    .RefNo = mvarBatchNo
                    .Amount = mvarAmount
                    .ChargesType = Val(arrSTaxVchInfo(0))
                    .PatternNo = Val(arrSTaxVchInfo(1))
                    .TaxCode = Val(arrSTaxVchInfo(2))
                    ' Unlike the other numeric fields, Charges takes the raw text without passing
                    ' it through Val.
                    .Charges = arrSTaxVchInfo(3)
                    .LedgerCode = Val(arrSTaxVchInfo(4))
                    .PLAcNo = Val(arrSTaxVchInfo(5))
                    .PartyAcno = mvarDraftCode
                    .OprRunDate = Now
                    .OprUserId = mvarOpr
                    Call .InsertUpdateRecord(EnumClass.DataUpdateEnum.Immediate)
                End With
            Next i
            robjServTaxApplyLogData = Nothing
            objServTaxApplyLog = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "ApplyServiceTaxLog", gModuleName)
        End Try
    End Function 'OLD NAME: ApplyServiceTaxLog

    ''' <summary>
    ''' Posts a four-leg DD cancellation voucher for crVchAmt. The first two legs are on dblAcNo and
    ''' the GL payable account in branch intRemBranchcode; the last two are on head-office clearing
    ''' accounts in branch IntBrCode.
    ''' </summary>
    Public Function GenerateRemitPaybleReversVoucher(ByVal dblAcNo As Double, ByVal iVchTp As Short, ByVal crVchAmt As Decimal, ByVal pAgstAutoNo As Integer, ByVal intRemBranchcode As Integer, ByVal objTrnRemitDtl As bTrnRemitDetails) As Boolean

        Dim rsTemp As DataTable
        Dim crVchGLAcno As Double
        Dim drVchGLAcno_ClRembranch As Double

        Dim RemMast As bBranchMaster
        Dim IntBrCode As Integer

        Dim lngGLPayableAc As Double
        Dim RBrParam As dRemitBrParameters

        Dim robjBrHOAccounts As dBranchHOAccounts
        Dim mAgstDailyTrans As bDailyTransactions


        Try
            RemMast = New bBranchMaster
            lngGLPayableAc = 0

            ' Nothing is posted when the remitting branch named in objTrnRemitDtl is not found or
            ' has CoreBankingStatus 0.
            If RemMast.GetRecord(objTrnRemitDtl.RemBranchCode) Then
                If RemMast.CoreBankingStatus = 0 Then
                    GenerateRemitPaybleReversVoucher = False
                    Exit Function
                End If
            Else
                GenerateRemitPaybleReversVoucher = False
                Exit Function
            End If

            RemMast = Nothing

            RBrParam = New dRemitBrParameters
            With RBrParam

                ' The voucher type selects which branch remittance parameter supplies the GL
                ' payable account: cancellation, revalidation or income voucher.
                ' ServiceChargesRemDuplicate matches the Case but has no branch of its own. Like
                ' any unlisted type, it leaves lngGLPayableAc at 0 and fails the check below.
                Select Case iVchTp
                    Case EnumClass.VoucherTypesEnum.ServiceChargesRemCancel, EnumClass.VoucherTypesEnum.ServiceChargesRemDuplicate, EnumClass.VoucherTypesEnum.ServiceChargesRemRevalidat, EnumClass.VoucherTypesEnum.ServiceChargesRemIncomeVoucher

                        If iVchTp = EnumClass.VoucherTypesEnum.ServiceChargesRemCancel Then
                            lngGLPayableAc = .GetGlPayableAcno(BranchCode, EnumClass.RemittanceParam.GLPayableForCancel, dblAcNo)
                        ElseIf iVchTp = EnumClass.VoucherTypesEnum.ServiceChargesRemRevalidat Then
                            lngGLPayableAc = .GetGlPayableAcno(BranchCode, EnumClass.RemittanceParam.GLPayableForRevalidation, dblAcNo)
                        ElseIf iVchTp = EnumClass.VoucherTypesEnum.ServiceChargesRemIncomeVoucher Then
                            lngGLPayableAc = .GetGlPayableAcno(BranchCode, EnumClass.RemittanceParam.GLPayableForCharges, dblAcNo)
                        End If
                End Select
            End With

            ' A zero account appends a pipe-terminated message to ErrorStr and returns False
            ' before any leg is written.
            If lngGLPayableAc = 0 Then
                ErrorStr = ErrorStr & "GL Payable A/c not found in Branch Remmit Control|"
                GenerateRemitPaybleReversVoucher = False
                Exit Function
            End If

            robjBrHOAccounts = New dBranchHOAccounts
            ' Takes brhoacno from the first row for the local branch; with no rows, crVchGLAcno
            ' stays 0 going into the next call.
            rsTemp = robjBrHOAccounts.GetRecord(BranchCode, "")
            If rsTemp.Rows.Count > 0 Then
                crVchGLAcno = rsTemp.Rows(0)("brhoacno")
            End If

            robjBrHOAccounts = New dBranchHOAccounts
            ' The values of crVchGLAcno, drVchGLAcno_ClRembranch and IntBrCode as they stand after
            ' this call are the accounts and branch used by the last two legs.
            Call robjBrHOAccounts.GetBranchHOAccount(BranchCode, objTrnRemitDtl.RemBranchCode, crVchGLAcno, drVchGLAcno_ClRembranch, IntBrCode)

            robjBrHOAccounts = Nothing

            mAgstDailyTrans = New bDailyTransactions

            'Local Branch Entry
            '------------------
            'Dr Customer Draft Payable gl
            '------------------
            'Cr Clearing gl of local branch.

            With mAgstDailyTrans
                ' Under the labelling rule in strVoucherStr (CrDr below 4 shown as Cr), CrDr 3 is
                ' the Cr side and 6 the Dr side. Both legs of each pair carry crVchAmt, so each
                ' pair balances. For example, a crVchAmt of 1000 puts 1000 on dblAcNo with CrDr 3
                ' and 1000 on the payable account with CrDr 6.
                .AcNo = dblAcNo
                .CrDr = 3
                .TrnType = 3
                .Amount = crVchAmt
                .Particulars = "DD cancellation "
                .BranchCode = intRemBranchcode
                .VoucherType = 1
                .VoucherTakenFrom = 1
                .OperatorID = OperatorID
                .AuthorisationNode = 0
                .EntryNode = 0
                .Supervisor = OperatorID
                .SystemGenerated = 1

                ' Only this leg copies TDBatchNumber and ScrollID from mTrnDailyMtlyTrans. The
                ' later legs reuse the same object and keep these values, because nothing resets
                ' them.
                .TDBatchNumber = mTrnDailyMtlyTrans.TDBatchNumber
                .ScrollID = mTrnDailyMtlyTrans.ScrollID
            End With

            ' sSaveDailyTrn receives the reference by value, so clearing its own parameter leaves
            ' mAgstDailyTrans usable for the next leg. A failed save only adds to ErrorStr, and
            ' the remaining legs are still posted.
            Call sSaveDailyTrn(mAgstDailyTrans)

            With mAgstDailyTrans
                .AcNo = lngGLPayableAc
                .CrDr = 6
                .TrnType = 3
                .Amount = crVchAmt
                .Particulars = "DD cancellation "
                .BranchCode = intRemBranchcode
                .VoucherType = 1
                .VoucherTakenFrom = 1
                .OperatorID = OperatorID
                .AuthorisationNode = 0
                .EntryNode = 0
                .Supervisor = OperatorID
                .SystemGenerated = 1
            End With

            Call sSaveDailyTrn(mAgstDailyTrans)

            'Dr Clearing gl of local branch.
            '-------------------------
            'Cr Clr A/c of selected branch
            '-------------------------

            With mAgstDailyTrans
                ' The second pair switches to IntBrCode, as set by GetBranchHOAccount, instead of
                ' intRemBranchcode.
                .AcNo = crVchGLAcno
                .BranchCode = IntBrCode
                .CrDr = 3
                .TrnType = 3
                .Amount = crVchAmt
                .Particulars = "DD cancellation "
                .VoucherType = 1
                .VoucherTakenFrom = 1
                .OperatorID = OperatorID
                .AuthorisationNode = 0
                .EntryNode = 0
                .Supervisor = OperatorID
                .SystemGenerated = 1
            End With

            Call sSaveDailyTrn(mAgstDailyTrans)

            With mAgstDailyTrans
                .AcNo = drVchGLAcno_ClRembranch
                .BranchCode = IntBrCode
                .CrDr = 6
                .TrnType = 3
                .Amount = crVchAmt
                .Particulars = "DD cancellation "
                .VoucherType = 1
                .VoucherTakenFrom = 1
                .OperatorID = OperatorID
                .AuthorisationNode = 0
                .EntryNode = 0
                .Supervisor = OperatorID
                .SystemGenerated = 1
            End With

            Call sSaveDailyTrn(mAgstDailyTrans)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateRemitPaybleReversVoucher", "BRemitTransactions")
        Finally
            ' Drops the local references whether the legs completed or an exception was rethrown.
            RBrParam = Nothing
            mAgstDailyTrans = Nothing
        End Try
    End Function 'OLD NAME: GenerateRemitPaybleReversVoucher

    ''' <summary>
    ''' Stamps the system-generated fields shared by every leg and inserts the entry immediately. A
    ''' Nothing argument is replaced locally by a new object.
    ''' </summary>
    Private Function sSaveDailyTrn(ByVal objDailyTrans As bDailyTransactions) As Boolean

        Try


            If objDailyTrans Is Nothing Then
                objDailyTrans = New bDailyTransactions
            End If

            With objDailyTrans
                ' Clears TrnAuto on each call, so a number left on a reused object by an earlier
                ' save is not carried into the next one.
                .TrnAuto = 0
                .EntryTime = Now
                .AuthorisationTime = Now
                .Authorised = 1
                .SystemGenerated = AccNatureEnum.anSystem
                .DenominationFlag = 0
                If CashierAuto > 0 Then
                    .DenominationFlag = 1
                    .CashierAuto = CashierAuto
                End If
                .TrnProcessType = EnumClass.TransProcessEnum.SystemProcess
                ' A zero amount is skipped silently, with no record and no ErrorStr entry. A
                ' failed insert appends the record's ErrorStr, and the method carries on without
                ' raising.
                If .Amount <> 0 Then
                    If Not .InsertUpdateRecord(EnumClass.DataUpdateEnum.Immediate) Then
                        ErrorStr = ErrorStr & .ErrorStr
                    End If
                End If
            End With

        Catch exp As Exception
            Throw LANVOVEXError(exp, "sSaveDailyTrn", "")
        Finally
            ' Clears only this local copy of the reference; the caller's variable still points to
            ' the object.
            objDailyTrans = Nothing
        End Try
    End Function 'OLD NAME: sSaveDailyTrn
End Class
