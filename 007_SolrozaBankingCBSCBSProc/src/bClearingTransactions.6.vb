' Passes and rejects clearing transactions, posts one GL voucher for each clearing type, fetches
' lists for credit posting, and inserts multiple-credit entries into daily transactions. PassTrn
' and RejectTrn reload a record by number, date and branch, put back the authoriser fields
' captured before the reload, and update it while a class-level pass or reject flag is set. The
' posting methods share objDlyPost and the PostCreditEvent event. Per-type totals live in arrays
' indexed by clearing type, read as 1 to 6 by Generate_GL_Voucher.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data
Imports Functions

Partial Public Class bClearingTransactions
    Inherits BusinessCommon

#Region " Enumerated Constants "

#End Region

#Region "   Clearing Passing :-    "

    ''' <summary>
    ''' Returns True when the update succeeds and, for a loan debit whose account is found, when the
    ''' shadow amounts and the disbursement-schedule mark are also saved. Returns False if the
    ''' record is not found, if the passing supervisor is the entering operator, or if any save
    ''' fails.
    ''' </summary>
    Public Function PassTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, ByVal TranDate As Object, Optional ByRef vGlobalAutho As Object = Nothing) As Boolean
        Dim _PrincipleClg As Decimal
        Dim _ChargeClg As Decimal
        Dim _InterestClg As Decimal
        Dim _PenalClg As Decimal

        Dim CurSupervisor As Integer
        Dim CurAuthorisationNode As Short
        Dim blnGlobalAutho As Boolean
        Dim objAcmast As bAccounts
        Dim blnIsRecUpd As Boolean
        Dim blnIsLoanMarked As Boolean
        Try

            blnIsRecUpd = False
            blnPass = False
            blnReject = False
            blnSamePassingUsr = False
            blnGlobalAutho = False

            ' Only whether an argument was supplied matters; any non-Nothing value switches to
            ' global authorisation.
            If Not IsNothing(vGlobalAutho) Then blnGlobalAutho = True

            ' GetRecord overwrites the instance's properties, so the passing supervisor and node
            ' are kept here and written back after the reload.
            CurSupervisor = Me.Supervisor
            CurAuthorisationNode = Me.AuthorisationNode
            ' Set before the update so InsertUpdateRecord runs as a pass; it is cleared again once
            ' the pass is done.
            blnPass = True

            ' The loan recovery split set by the caller is saved now, because the reload below can
            ' replace it.
            _PrincipleClg = LoanRecPrinciple
            _ChargeClg = LoanRecCharges
            _InterestClg = LoanRecInterest
            _PenalClg = LoanRecPenal

            If Me.GetRecord(RecordNo, TranDate, BranchID) = True Then

                Me.Supervisor = CurSupervisor
                Me.AuthorisationNode = CurAuthorisationNode

                ' Under global authorisation the split comes from setLoanRecValues instead of the
                ' caller's values.
                If blnGlobalAutho = True And Me.VoucherType = VoucherTypesEnum.LoanDebit Then
                    setLoanRecValues()
                End If

                If blnGlobalAutho = False And Me.VoucherType = VoucherTypesEnum.LoanDebit Then
                    LoanRecPrinciple = _PrincipleClg
                    LoanRecCharges = _ChargeClg
                    LoanRecInterest = _InterestClg
                    LoanRecPenal = _PenalClg
                End If

                ' The same user may not enter and pass a voucher; the error text carries TrnAuto
                ' and the result stays False.
                If CurSupervisor = Me.OperatorID Then
                    blnSamePassingUsr = True
                    '//Set the Error Message 
                    Me.ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0344"), Me.TrnAuto)
                Else

                    ' If this update fails, nothing is marked on the loan and the recovery amounts
                    ' are zeroed below.
                    If Me.InsertUpdateRecord(DataUpdateEnum.Update) = True Then

                        'MARK THE FLAG IN RESPECTIVE LOAN ACCOUNT TO AVOID DISBURSEMENT IF TALLY NOT DONE
                        If Me.VoucherType = VoucherTypesEnum.LoanDebit Then

                            objAcmast = New bAccounts

                            With objAcmast
                                ' When the loan account is not found, the pass still counts as
                                ' done, without shadow marks.
                                If .GetRecord(Me.Acno) = True Then

                                    With .LoanDetails

                                        ' Shadow amounts add up across passes: a ShadowPrinciple
                                        ' of 1000 plus a LoanRecPrinciple of 250 gives 1250.
                                        .ShadowPrinciple = .ShadowPrinciple + LoanRecPrinciple
                                        .ShadowCharges = .ShadowCharges + LoanRecCharges
                                        .ShadowInterest = .ShadowInterest + LoanRecInterest

                                        .ShadowPenal = .ShadowPenal + LoanRecPenal
                                        blnIsRecUpd = objAcmast.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                                        ' The disbursement schedule is marked only after the loan
                                        ' details row is saved.
                                        If blnIsRecUpd Then blnIsRecUpd = MarkUsedAmountInDisbSchd(1)
                                    End With

                                    blnIsLoanMarked = True
                                Else
                                    blnIsRecUpd = True
                                End If

                            End With

                        Else
                            blnIsRecUpd = True
                        End If

                    End If

                    ' Zeroing the recovery fields stops amounts from this voucher from carrying
                    ' into the next call on the same object.
                    If blnIsLoanMarked = False Then
                        LoanRecCharges = 0
                        LoanRecPenal = 0
                        LoanRecPrinciple = 0
                        LoanRecInterest = 0

                        _ChargeClg = Nothing
                        _PenalClg = Nothing
                        _PrincipleClg = Nothing
                        _InterestClg = Nothing
                    End If

                End If

            End If

            ' Flags are reset on the normal path so later calls on this object don't run as a pass
            ' or reject.
            blnPass = False
            blnReject = False
            blnSamePassingUsr = False

        Catch ex As Exception
            ' Errors are wrapped with the method and module name and thrown again, so the caller
            ' sees the failure, not a False result.
            Throw LANVOVEXError(ex, "PassTrn", gModuleName)
        Finally
            objAcmast = Nothing
        End Try
        Return blnIsRecUpd
    End Function

    ''' <summary>
    ''' Same pattern as PassTrn: the correction authoriser, node and reject code are saved before
    ''' GetRecord and written back after it. Returns True only if the record is found and the update
    ''' succeeds.
    ''' </summary>
    Public Function RejectTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, ByVal TranDate As Object) As Boolean
        Dim CurCorrectnAuth As Integer
        Dim CurCorrecNode As Short
        Dim CurRejCode As Short
        Try
            RejectTrn = False
            blnPass = False
            blnReject = False

            '//VR1 : Save Current User ID and Auth. Node 
            CurCorrectnAuth = Me.CorrectionAuthoriser
            CurCorrecNode = Me.CorrectionNode

            ' Set before the update so InsertUpdateRecord runs as a reject.
            blnReject = True
            CurRejCode = Me.RejectCode
            If Me.GetRecord(RecordNo, TranDate, BranchID) = True Then

                Me.CorrectionAuthoriser = CurCorrectnAuth
                Me.CorrectionNode = CurCorrecNode
                Me.RejectCode = CurRejCode

                If Me.InsertUpdateRecord(DataUpdateEnum.Update) = True Then

                    RejectTrn = True

                End If

            End If

            blnPass = False
            blnReject = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectTrn", gModuleName)
        End Try
    End Function

#End Region

#Region "   Clearing - Generate Voucher    "
    ''' <summary>
    ''' For each clearing type 1 to 6 with a nonzero entry in vTotClgChg, inserts a GL transaction
    ''' for vTotClgAmt of that type into the city's clearing GL account. Returns False if any insert
    ''' fails, but keeps looping over the other types.
    ''' </summary>
    Public Function Generate_GL_Voucher(ByVal vTotClgChg As Object, ByVal vTotClgAmt As Object) As Boolean
        Dim strClgType As String = ""
        Dim iClg_Gl_AC As Double
        Dim iClg_City As Short
        Dim objBnkPara As bBankParameters
        Dim objBranch As bBranchMaster
        Dim objCity As bCities
        Dim intCnt As Short


        Try
            Generate_GL_Voucher = True
            ' An existing objDlyPost is reused, so its Accounts object may already be loaded.
            If objDlyPost Is Nothing Then objDlyPost = New bDailyTransactions

            objBnkPara = New bBankParameters
            objCity = New bCities
            objBranch = New bBranchMaster


            ' Stays an empty string when the branch is not found, and that value is then used as
            ' the transaction date.
            Dim objValDt As Object = ""

            If objBranch.GetRecord(Me.BranchCode) = True Then
                iClg_City = objBranch.CityCode
                objValDt = objBranch.WorkingDate
            End If

            ' A city code of 0 skips the city lookup, leaving the GL account at 0.
            If iClg_City > 0 Then
                If objCity.GetRecord(iClg_City) = True Then
                    iClg_Gl_AC = objCity.ClearingGLAc
                End If
            End If

            objCity = Nothing
            objBranch = Nothing

            ' If bank parameters can't be read, no vouchers are posted and the result stays True.
            If objBnkPara.GetRecord = True Then

                ' Labels are built from the index, so intCnt 3 gives "3- High Value" in the
                ' particulars.
                For intCnt = 1 To 6
                    strClgType = CStr(intCnt) & "- Normal"
                    If intCnt = 2 Then strClgType = CStr(intCnt) & "-  Second"
                    If intCnt = 3 Then strClgType = CStr(intCnt) & "- High Value"
                    If intCnt = 4 Then strClgType = CStr(intCnt) & "- Instrument"
                    If intCnt = 5 Then strClgType = CStr(intCnt) & "- Special"
                    If intCnt = 6 Then strClgType = CStr(intCnt) & "- Return"

                    ' The first array only decides whether a type is posted; the posted amount
                    ' comes from the second array.
                    If vTotClgChg(intCnt) <> 0 Then
                        If objDlyPost.Accounts Is Nothing Then objDlyPost.Accounts = New bAccounts

                        With objDlyPost.Accounts
                            ' When the clearing GL account is not found, that type is skipped
                            ' without changing the result.
                            If .GetRecord(iClg_Gl_AC) = True Then

                                With objDlyPost
                                    .InitTrn()
                                    .BranchCode = Me.BranchCode
                                    .AcNo = iClg_Gl_AC
                                    .AcType = .Accounts.AcType
                                    .Amount = vTotClgAmt(intCnt)
                                    .TrnDate = objValDt
                                    .CrDr = TransactionNatureEnum.GLTransaction
                                    .TrnType = 2
                                    .Particulars = "Clearing Posting - Clearing Type:" & strClgType
                                    .Status = StatusEnum.Initialised
                                    .VoucherType = VoucherTypesEnum.ClearingPosting
                                    .VoucherTakenFrom = ModuleTypesEnum.ConvClearingModule
                                    .Supervisor = Me.OperatorID
                                    .OperatorID = Me.OperatorID
                                    .EntryNode = Me.EntryNode
                                    .SystemGenerated = SystemGeneratedEnum.SystemGenerated
                                    .DenominationFlag = 1
                                    ' Each voucher is tagged with the loop index as its clearing
                                    ' type.
                                    .ClearingDetails.ClearingType = intCnt

                                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.ClearingPostCredit

                                    'METHOD TO INSERT OR UPDATE RECORDS IN DAILY TRANSACTIONS
                                    'FLAG VOUCHER GENERATED FOR PARTICULAR CLEARING TYPE
                                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then

                                        ' The message gets the type, its value from the first
                                        ' array and its amount.
                                        strEventMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0345"), intCnt, vTotClgChg(intCnt), vTotClgAmt(intCnt))

                                        RaiseEvent PostCreditEvent(strEventMsg)

                                    Else
                                        Generate_GL_Voucher = False
                                    End If
                                    strEventMsg = ""

                                End With

                            End If
                        End With
                    End If
                Next
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Generate_GL_Voucher", gModuleName)
        Finally
            objBnkPara = Nothing
            objCity = Nothing
            objBranch = Nothing
        End Try
    End Function

#End Region

#Region "Post Credit Events"

    ''' <summary>
    ''' Copies the home-clearing settings onto the data-layer object, then calls it, passing the
    ''' clearing type only when one was supplied, so the data layer's own default applies otherwise.
    ''' </summary>
    Public Function GetIndividualListForPosting_Cr(ByVal Posting_Cr As ClearingPostCreditEnum, ByVal lgBranchId As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing) As System.Data.DataTable
        Dim objClgTran As dClearingTransactions
        Try
            objClgTran = New dClearingTransactions

            objClgTran.blnIsEnableHomeClearing = Me.blnIsEnableHomeClearing
            objClgTran.bytHomeLocal = Me.bytHomeLocal

            If IsNothing(iClgType) Then
                Return objClgTran.GetIndividualListForPosting_Cr(Posting_Cr, lgBranchId, vrClgDate)
            Else
                Return objClgTran.GetIndividualListForPosting_Cr(Posting_Cr, lgBranchId, vrClgDate, iClgType)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIndividualListForPosting_Cr", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer with one of four argument sets, leaving out whichever of
    ''' clearing type and auto number is Nothing.
    ''' </summary>
    Public Function GetListForPosting_Cr(ByVal Posting_Cr As ClearingPostCreditEnum, ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef lgAutoNo As Object = Nothing) As System.Data.DataTable

        Dim objClgTran As dClearingTransactions

        Try
            objClgTran = New dClearingTransactions

            If IsNothing(iClgType) Then
                If IsNothing(lgAutoNo) Then
                    Return objClgTran.GetListForPosting_Cr(Posting_Cr, BranchID, vrClgDate)
                Else
                    Return objClgTran.GetListForPosting_Cr(Posting_Cr, BranchID, vrClgDate, , lgAutoNo)
                End If
            ElseIf Not IsNothing(iClgType) Then
                If IsNothing(lgAutoNo) Then
                    Return objClgTran.GetListForPosting_Cr(Posting_Cr, BranchID, vrClgDate, iClgType)
                Else
                    Return objClgTran.GetListForPosting_Cr(Posting_Cr, BranchID, vrClgDate, iClgType, lgAutoNo)
                End If
            End If

            Return Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPosting_Cr", gModuleName)
        Finally
            objClgTran = Nothing
        End Try

    End Function

    ''' <summary>
    ''' For each item in ObjTrnClgMultipleCrColl, inserts a daily credit to its account using the
    ''' instance's clearing fields, then writes the new daily TrnAuto and date back onto the item.
    ''' Each failure appends a message plus "|" to ErrorStr and makes the result False.
    ''' </summary>
    Public Function InsertMultiple_Cr_In_Daily(ByRef vTotClgChq As Object, ByRef vTotClgAmt As Object) As Boolean

        Dim intCnt As Short
        Dim blnTranFlag As Boolean = True
        Dim vTranDate As Object


        Try
            InsertMultiple_Cr_In_Daily = True

            With ObjTrnClgMultipleCrColl

                ' The working date is fetched once, so every credit in the batch gets the same
                ' transaction date.
                vTranDate = FetchWorkingDate(Me.BranchCode)

                ' The collection is read as 1-based.
                For intCnt = 1 To .Count

                    ' objDlyPost must already exist; this method creates only its Accounts object.
                    If objDlyPost.Accounts Is Nothing Then objDlyPost.Accounts = New bAccounts

                    If objDlyPost.Accounts.GetRecord(.Item(intCnt).CreditAcno) = True Then

                        ' Counts vouchers since the last progress event; used by the batching
                        ' check below.
                        fintCurrVch = fintCurrVch + 1

                        objDlyPost.InitTrn()
                        objDlyPost.BranchCode = Me.BranchCode

                        objDlyPost.AcNo = .Item(intCnt).CreditAcno
                        objDlyPost.AcType = objDlyPost.Accounts.AcType
                        objDlyPost.TrnDate = vTranDate
                        objDlyPost.Amount = .Item(intCnt).Amount

                        If GetBankNature = BankNatureEnum.Overseas Then
                            ' Overseas banks leave out the drawer name; both forms are cut to 100
                            ' characters.
                            objDlyPost.Particulars = Left(.Item(intCnt).Particulars & " Bk:" & Me.BankCode & ",Clg Br:" & Me.ClgBranch, 100)
                        Else
                            objDlyPost.Particulars = Left(.Item(intCnt).Particulars & ", Drawee:" & Trim(Me.drawername) & ", Bank:" & Me.BankCode & ",Clg Br:" & Me.ClgBranch, 100)
                        End If

                        objDlyPost.CrDr = Me.CrDr
                        objDlyPost.TrnType = Me.TrnType
                        objDlyPost.VoucherType = Me.VoucherType
                        objDlyPost.VoucherTakenFrom = Me.VoucherTakenFrom
                        ' Unlike the GL voucher, these entries are marked as not system generated.
                        objDlyPost.SystemGenerated = EnumClass.SystemGeneratedEnum.NotGenerated
                        objDlyPost.ScrollID = Me.ScrollID
                        objDlyPost.EntryNode = Me.EntryNode
                        objDlyPost.Status = StatusEnum.Initialised

                        objDlyPost.OperatorID = Me.OperatorID

                        objDlyPost.Supervisor = Me.Supervisor

                        'Set values into props and record will store into DB thru method 
                        objDlyPost.ClearingDetails.ClearingType = Me.ClgType
                        objDlyPost.ClearingDetails.CreditMultiIndicator = Me.CreditMultiIndicator
                        objDlyPost.ClearingDetails.BankCode = Me.BankCode
                        objDlyPost.ClearingDetails.BranchCode = Me.BranchCode
                        objDlyPost.ClearingDetails.Branch = Me.ClgBranch
                        ' The clearing detail keeps the instance's TrnDate for both dates, while
                        ' the daily row uses the branch working date.
                        objDlyPost.ClearingDetails.TrnDate = Me.TrnDate
                        objDlyPost.ClearingDetails.BookingDate = Me.TrnDate

                        objDlyPost.TrnProcessType = Enums.EnumClass.TransProcessEnum.ClgMultipleCreditInsert

                        'METHOD TO INSERT OR UPDATE RECORDS IN DAILY TRANSACTIONS
                        If objDlyPost.InsertUpdateRecord(DataUpdateEnum.Insert) = True Then

                            'FLAG VOUCHER GENERATED FOR PARTICULAR CLEARING TYPE
                            blnTranFlag = True

                            ' The item is read again by auto number, date, branch and credit ID
                            ' before its value fields are updated.
                            If .Item(intCnt).GetRecord(.Item(intCnt).Auto_Renamed, .Item(intCnt).TrnDate, .Item(intCnt).BranchCode, .Item(intCnt).CreditID) = True Then

                                .Item(intCnt).ValueAuto = objDlyPost.TrnAuto
                                .Item(intCnt).ValueDate = objDlyPost.TrnDate
                                blnTranFlag = .Item(intCnt).InsertUpdateRecord(DataUpdateEnum.Update)
                                ' A failed write-back stops the loop, and this item's amount is
                                ' not added to the totals.
                                If blnTranFlag = False Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0346") & "|"
                                    InsertMultiple_Cr_In_Daily = False
                                    Exit For
                                End If
                            Else
                                blnTranFlag = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0348") & "|"
                                InsertMultiple_Cr_In_Daily = False
                                ' Leaves at once, so this item and all later items are not added
                                ' to the totals.
                                Exit Function
                            End If

                            strEventMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, ""), objDlyPost.AcNo, Me.ChequeNumber, objDlyPost.Amount, Me.ClgType) & "|"

                            ' Events fire in batches. With a threshold of 10 and 25 vouchers,
                            ' events fire at 10 and 20; then 5 remain, the threshold drops to 5,
                            ' and the last event fires at 25. Each event carries only the latest
                            ' item's message, because strEventMsg is replaced, not appended.
                            If fintCurrVch >= flgCtrVchPost Then
                                RaiseEvent PostCreditEvent(strEventMsg)
                                strEventMsg = ""
                                lngTotVch = lngTotVch - fintCurrVch
                                fintCurrVch = 0

                                If lngTotVch < flgCtrVchPost Then
                                    flgCtrVchPost = lngTotVch
                                End If
                            End If

                        Else
                            ' A failed daily insert only skips this item; the loop goes on to the
                            ' next.
                            blnTranFlag = False
                            InsertMultiple_Cr_In_Daily = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0349") & "|"
                        End If
                    Else
                        blnTranFlag = False
                        InsertMultiple_Cr_In_Daily = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0350") & "|"
                    End If

                    If blnTranFlag = True Then
                        ' Totals go to the slot for the instance's ClgType, not the item's: with
                        ' ClgType 2, items of 500 and 300 add 800 and a count of 2 to slot 2.
                        vTotClgAmt(ClgType) = vTotClgAmt(ClgType) + .Item(intCnt).Amount
                        vTotClgChq(ClgType) = vTotClgChq(ClgType) + 1
                    End If

                Next
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertMultiple_Cr_In_Daily", gModuleName)
        End Try

    End Function

#End Region
End Class
