' Posts automatic vouchers and runs the account checks behind them for loan reversals, loan
' charges, inward clearing differences and disbursement allotment. Each posting method loads the
' shared transaction properties (AcNo, BranchCode, TrnDate, Amount, CrDr, VoucherType, Particulars
' and so on) and then calls InsertUpdateRecord. After each insert, Auto_Renamed is read for the
' notice message and for the special-transaction row. It is then cleared before the next leg is
' inserted. Two-leg postings reuse every property the second leg does not reassign. Failures come
' back as False, with "|"-terminated messages in ErrorStr or NotifyEventMsg events, and exceptions
' are caught inside every method.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.uTellerInperson
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions

Partial Public Class uDailyTransactions
    Inherits BusinessCommon
    ''Variable Declaration


    Public Function MarkLoanPrincipleReversal(ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal dblNewAcno As Double, ByVal lgOrgRecNo As Integer, ByVal vrOrgTrnDate As Object, ByVal crTrnAmt As Decimal, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean
        ' Moves a disbursed loan principal from the original account to a new one. It checks the
        ' amount against both accounts, then looks up the original transaction. It credits the
        ' original account, debits the new account, and writes a special-transaction row for each
        ' leg. Only the path where both inserts succeed returns True. Each earlier check that
        ' fails jumps to LastLine with False.
        Dim objLoan As New bTrnLoanDetails
        Dim vrSysDate As Object
        Dim blnfound As Boolean

        ' Exceptions are swallowed, and the caller then gets False.
        Try
            objLoan = New bTrnLoanDetails
            MySplTrnObj = New bTrnSpl

            ' Both vouchers are dated on the branch working date. vrOrgTrnDate is used only to
            ' find the original record and to fill the special-transaction particulars.
            vrSysDate = FetchWorkingDate(lgBranchId)

            If Not isDisbAmountAvail(dblOrgAcno, crTrnAmt) Then
                MarkLoanPrincipleReversal = False
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0396")
                GoTo LastLine
            End If

            ' isValidLoanDisbAmount takes no arguments, so the new account, working date and
            ' amount are loaded into the shared properties before it is called.
            AcNo = dblNewAcno
            TrnDate = vrSysDate
            Amount = crTrnAmt


            If Not isValidLoanDisbAmount() Then
                MarkLoanPrincipleReversal = False
                GoTo LastLine
            End If

            ' If the original record is not found, nothing is posted and False is returned.
            MarkLoanPrincipleReversal = True
            ' A successful GetRecord supplies the RecPrinciple, RecCharges, RecPenal and
            ' RecInterest values that are packed into both special-transaction rows.
            If objLoan.GetRecord(vrOrgTrnDate, lgOrgRecNo, lgBranchId) Then
                AcNo = dblOrgAcno
                BranchCode = lgBranchId
                TrnDate = vrSysDate
                ' The first leg credits crTrnAmt to the original account as a loan principle
                ' reversal voucher.
                CrDr = TransactionNatureEnum.Credit
                TrnType = 23
                Amount = crTrnAmt
                Operator_Renamed = lgOpr
                EntryNode = lgEntryNode
                VoucherType = VoucherTypesEnum.LoanPrincipleReversalVoucher
                VoucherTakenFrom = ModuleTypesEnum.LoanDisbursement
                Particulars = "Loan Principle Reversal Voucher Agst Rec:" & lgOrgRecNo
                ChequeDate = vrSysDate
                TrnProcessType = TransProcessEnum.AutomaticTransaction

                ' If this insert fails, the method stops before any special-transaction row is
                ' written.
                blnfound = InsertUpdateRecord(DataUpdateEnum.Insert)
                If blnfound Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0384"), Auto_Renamed))
                Else
                    MarkLoanPrincipleReversal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0385"))
                    GoTo LastLine
                End If

                With MySplTrnObj
                    ' Seven fields are joined with Chr(28) separators. For example, a reversal of
                    ' 5000 against record 17 begins with the original date, then "17", then
                    ' "5000", followed by the four loan record values.
                    .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & crTrnAmt & Chr(28) & objLoan.RecPrinciple & Chr(28) & objLoan.RecCharges & _
                                Chr(28) & objLoan.RecPenal & Chr(28) & objLoan.RecInterest
                    .Status = 1
                    .ScrollID = ScrollID
                    ' UpdateSpecialTransaction copies the current Auto_Renamed into TrnNo, so it
                    ' must run before Auto_Renamed is cleared for the second leg.
                    UpdateSpecialTransaction(DataUpdateEnum.Insert)
                End With

                'Generate Loan Principle Voucher Thrue Reversal
                Auto_Renamed = 0
                ' Branch, working date, TrnType, operator, entry node, cheque date and
                ' VoucherTakenFrom carry over from the first leg. Only the account, side, voucher
                ' type and particulars change, so the debit mirrors the credit for the same
                ' amount.
                AcNo = dblNewAcno
                Amount = crTrnAmt
                CrDr = TransactionNatureEnum.Debit
                VoucherType = VoucherTypesEnum.LoanDisbursementVoucher
                Particulars = "Loan Principle Voucher Thru Rev,Agst Rec:" & lgOrgRecNo & " And Agst Dr A/c:" & dblOrgAcno
                TrnProcessType = TransProcessEnum.AutomaticTransaction


                blnfound = InsertUpdateRecord(DataUpdateEnum.Insert)
                If blnfound Then
                    ' Trn0387 reports the debit voucher's number and Trn0514 reports the ScrollID
                    ' that both special-transaction rows carry.
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0387"), Auto_Renamed))
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0514"), ScrollID))
                    'Code Added On 04/03/2006 For Marking The Special Transaction With Scroll Id
                    With MySplTrnObj
                        ' The same particulars are written again, this time under the debit
                        ' voucher's Auto_Renamed, so both vouchers point back to the original
                        ' record.
                        .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & crTrnAmt & Chr(28) & objLoan.RecPrinciple & Chr(28) & objLoan.RecCharges & _
                                    Chr(28) & objLoan.RecPenal & Chr(28) & objLoan.RecInterest
                        .Status = 1
                        .ScrollID = ScrollID
                        UpdateSpecialTransaction(DataUpdateEnum.Insert)
                    End With
                Else
                    ' If the debit insert fails, the credit voucher and its special row already
                    ' inserted remain, and only False and Trn0515 are returned.
                    MarkLoanPrincipleReversal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0515"))
                End If
            Else
                MarkLoanPrincipleReversal = False
            End If

        Catch ex As Exception
            MarkLoanPrincipleReversal = False
        End Try

LastLine:

    End Function

    ''' <summary>
    ''' Checks whether an account can receive a reversed loan principal and passes its name back
    ''' through sRtnAcName. The checks do not stop at the first failure. The base-type check assigns
    ''' ErrorStr, and each later failing check appends its own "|"-terminated message, so one call
    ''' can report several problems. For example, an unauthorised, suspended account of the right
    ''' base type comes back with the Trn0028 and Trn0022 messages and False.
    ''' </summary>
    Public Function IsValidNewLoanReversalAc(ByVal dblLoanAcno As Double, ByRef sRtnAcName As String) As Boolean
        Dim blnValid As Boolean
        Dim objCust As New bCustomer
        Try
            blnValid = True
            ' Accounts is a shared member that is created only on first use and reused on later
            ' calls.
            If (Accounts Is Nothing) Then
                Accounts = New bAccounts
            End If
            objCust = New bCustomer

            If Accounts.GetRecord(dblLoanAcno, Nothing, 0, 0.0F, True, True) Then
                sRtnAcName = Accounts.Name
                If Accounts.BaseType <> 5 Then '~ Account is Loan Account
                    blnValid = False
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0399") & "|"
                End If
                With Accounts
                    '~ Return Error If The Account Is Not Authorised
                    If .Authorised <> 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0028") & "|"
                        blnValid = False
                    End If
                    '~ Return Error If The Account Is Closed/Suspended
                    Select Case .Status
                        Case AccountStatusEnum.Suspense
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"
                            blnValid = False
                        Case AccountStatusEnum.AccountClosed
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0400") & "|"
                            blnValid = False
                    End Select

                    '~ For Term Deposits Check The Process Over Flag
                    If .BaseType <> 1 AndAlso .ProcessOver = 0 Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0029") & "|"
                    Else
                        With objCust
                            If .GetRecord(Accounts.CustomerNumber) Then
                                ' The account is rejected only when both AuthorityToOperate and
                                ' Death hold the death values. An account whose customer record is
                                ' not found passes this check.
                                If .AuthorityToOperate = GeneralEnum.OperationalOrNot.Death AndAlso .Death = GeneralEnum.SuspendedOrNot.Death Then
                                    blnValid = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0341") & "|"
                                End If
                            End If
                        End With
                    End If
                End With
            Else
                ' For an unknown account, ErrorStr is replaced by the Trn0401 message alone.
                blnValid = False
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0401") & "|"
            End If
            IsValidNewLoanReversalAc = blnValid
            objCust = Nothing
        Catch ex As Exception
            ' An exception returns False, the function's default value.

        End Try
    End Function

    ''' <summary>
    ''' Writes the pending MySplTrnObj after stamping it with the current BranchCode, TrnDate and
    ''' Auto_Renamed. Callers set Particulars, Status and ScrollID first and call this right after
    ''' the voucher insert it belongs to. MySplTrnObj is created here if a caller has not created
    ''' it.
    ''' </summary>
    Public Function UpdateSpecialTransaction(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Try
            UpdateSpecialTransaction = True
            If (MySplTrnObj Is Nothing) Then MySplTrnObj = New bTrnSpl
            With MySplTrnObj
                .BranchCode = BranchCode
                .TrnDate = TrnDate
                .TrnNo = Auto_Renamed
                .InsertUpdateRecord(UpdateMode)
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Posts an inward clearing difference to the city's clearing suspense GL account. The sign of
    ''' crTrnDiffAmt picks the side and its magnitude becomes the amount. The result is the insert's
    ''' result, or True with Trn0403 in ErrorStr when no suspense account is found.
    ''' </summary>
    Public Function GenerateInwardClgOverDiffEntry(ByVal intCityCd As Short, ByVal lgBranchId As Integer, ByVal crTrnDiffAmt As Decimal, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean
        Dim lgSuspenseGLAc As Double
        Dim objCity As New bCities

        Try
            GenerateInwardClgOverDiffEntry = True
            objCity = New bCities

            If objCity.GetRecord(intCityCd) Then
                lgSuspenseGLAc = objCity.ClgSuspenseGLAc
            End If
            objCity = Nothing

            ' A city that is not found, or one whose suspense account is 0, leaves lgSuspenseGLAc
            ' at 0, so nothing is posted.
            If lgSuspenseGLAc > 0 Then
                AcNo = lgSuspenseGLAc
                BranchCode = lgBranchId
                ' For example, -250 posts a ClearingDebit of 250, while 250 (or 0) posts a
                ' ClearingCredit of that amount.
                CrDr = IIf(crTrnDiffAmt < 0, TransactionNatureEnum.ClearingDebit, TransactionNatureEnum.ClearingCredit)
                TrnType = 2
                Amount = Math.Abs(crTrnDiffAmt)
                EntryNode = lgEntryNode
                Operator_Renamed = lgOpr
                SystemGenerated = 1
                VoucherType = VoucherTypesEnum.InherentVoucherType
                VoucherTakenFrom = ModuleTypesEnum.Inward
                TrnProcessType = TransProcessEnum.Inward_OverDifferences
                Particulars = "Differnce Entry Generated For I/w Clg Over"

                GenerateInwardClgOverDiffEntry = InsertUpdateRecord(DataUpdateEnum.Insert)
            Else
                '~ GL A/c Not Found
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0403") & "|"
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Passes the call straight to dDailytransactions. If an exception is caught, the Decimal
    ''' default of 0 is returned.
    ''' </summary>
    Public Function GetMaxLoanDisbAmtForAllotment(ByVal dblAcNo As Double, ByVal vrTrnDate As Object) As Decimal
        Dim objDaily As New dDailytransactions
        Try
            objDaily = New dDailytransactions
            GetMaxLoanDisbAmtForAllotment = objDaily.GetMaxLoanDisbAmtForAllotment(dblAcNo, vrTrnDate)
            objDaily = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Allots the current transaction amount (mvarAmount) across the disbursement schedule rows for
    ''' mvarAcNo and mvarTrnDate, in the order the data layer returns them. Each row's ActualAmount
    ''' is filled up to its DisbAmount before moving to the next row. All changed rows are written
    ''' back in one InsertUpdateRecord call, and nothing is written when no rows are found.
    ''' </summary>
    Public Function UpdateDisbursementSchedule() As Boolean
        Dim objDis As New dDisbursementSchedule
        Dim dt As New DataTable
        Dim row As DataRow

        Dim crRemainingAmt As Decimal
        Dim crDifference As Decimal
        Dim crAllotmentAmount As Decimal
        Dim blnRes As Boolean

        Try
            UpdateDisbursementSchedule = True
            blnRes = True

            objDis = New dDisbursementSchedule
            dt = objDis.GetRecordsForLoanDisbAllotment(mvarAcNo, mvarTrnDate)
            If dt.Rows.Count <> 0 Then
                crRemainingAmt = mvarAmount

                For Each row In dt.Rows
                    ' Once the remainder reaches zero, later rows are left unchanged.
                    If crRemainingAmt > 0 Then
                        crDifference = IIf(IsDBNull(row("DisbAmount")) = True, 0, row("DisbAmount"))
                        crAllotmentAmount = IIf(IsDBNull(row("ActualAmount")) = True, 0, row("ActualAmount"))
                        ' A row's open portion is DisbAmount minus ActualAmount, with nulls read
                        ' as 0. For example, with 1000 to allot: a row with 600 and 200 has 400
                        ' open, so it is filled to 600, leaving 600. A next row with 800 and null
                        ' then gets ActualAmount 600, leaving 0.
                        If crRemainingAmt >= (crDifference - crAllotmentAmount) Then
                            row("ActualAmount") = row("DisbAmount")
                            ' Every row that receives part of the amount is stamped with the
                            ' transaction date as ActualDate.
                            row("ActualDate") = mvarTrnDate
                            crRemainingAmt = crRemainingAmt - (crDifference - crAllotmentAmount)
                        Else
                            row("ActualAmount") = IIf(IsDBNull(row("ActualAmount")) = True, 0, row("ActualAmount")) + crRemainingAmt
                            row("ActualDate") = mvarTrnDate
                            crRemainingAmt = 0
                        End If
                    End If
                Next

                blnRes = objDis.InsertUpdateRecord(dt)
            End If
            objDis = Nothing
            dt = Nothing
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Checks that a loan account exists, passes IsValidAccount and has BaseType 5, returning False
    ''' at the first failure. When IsValidAccount fails, this method adds no message of its own to
    ''' ErrorStr.
    ''' </summary>
    Public Function IsValidForLoanDrChargesMain(ByVal dblLoanAcno As Double, ByVal strRtnAcName As String) As Boolean

        Try
            IsValidForLoanDrChargesMain = True

            If Accounts Is Nothing Then
                Accounts = New bAccounts
            End If
            With Accounts
                If .GetRecord(dblLoanAcno, Nothing, 0, 0.0F, True, True) Then
                    strRtnAcName = .Name
                    If Not .IsValidAccount() Then
                        IsValidForLoanDrChargesMain = False
                        Exit Function
                    Else
                        If .BaseType <> 5 Then
                            IsValidForLoanDrChargesMain = False
                            ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0404") & "|"
                            Exit Function
                        End If
                    End If
                Else
                    IsValidForLoanDrChargesMain = False
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0401") & "|"
                    Exit Function
                End If
            End With

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Posts a loan charge in two legs: a debit of the charge to the loan account, then a credit to
    ''' the principle account returned by GetAmountForChargesGeneration. That call also returns the
    ''' computed charge and a status text. If it returns False, nothing is posted and True is
    ''' returned.
    ''' </summary>
    Public Function MarkLoanCharges(ByVal intChgType As ChgApplyAmtTypeEnum, ByVal dblAcNo As Double, ByVal lgBranchCode As Integer, ByVal intMainChgNo As Short, ByVal strPatNo As String, ByVal strSubPatNo As String, ByVal vrTrnDate As Object, ByVal lgOpr As Integer, ByVal lgNodeId As Integer, ByVal crChgEntered As Decimal) As Boolean
        Dim objLoan As New bLoanDetails
        Dim crAmount As Decimal
        Dim dblPrincipleAc As Double
        Dim blnFound As Boolean
        Dim SDGenerationStat As String = ""

        Try
            MarkLoanCharges = True
            objLoan = New bLoanDetails
            If objLoan.GetAmountForChargesGeneration(intChgType, dblAcNo, lgBranchCode, intMainChgNo, strPatNo, strSubPatNo, vrTrnDate, dblPrincipleAc, crAmount, SDGenerationStat) Then
                ' The method fails only when both the computed and the entered charge are zero.
                If crAmount = 0 And crChgEntered = 0 Then
                    MarkLoanCharges = False
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0405") & "|"
                    GoTo LastLine
                End If

                If dblPrincipleAc > 0 And (crAmount > 0 Or crChgEntered > 0) Then
                    'Mark Debit Tarnsaction
                    AcNo = dblAcNo
                    BranchCode = lgBranchCode
                    TrnDate = vrTrnDate
                    ChequeDate = vrTrnDate
                    ' A nonzero entered charge overrides the computed one. For example, computed
                    ' 150 and entered 200 posts 200, while computed 150 and entered 0 posts 150.
                    Amount = IIf(crChgEntered = 0, crAmount, crChgEntered)
                    TrnType = 15
                    CrDr = TransactionNatureEnum.Debit
                    VoucherType = VoucherTypesEnum.LoanChargesVoucher
                    VoucherTakenFrom = ModuleTypesEnum.LoanDisbursement
                    Operator_Renamed = lgOpr
                    EntryNode = lgNodeId
                    TrnProcessType = TransProcessEnum.AutomaticTransaction

                    ' IsValid is run against the shared properties before each of the two inserts.
                    If Not IsValid() Then
                        MarkLoanCharges = False
                        Exit Function
                    End If
                    blnFound = InsertUpdateRecord(DataUpdateEnum.Insert)
                    If blnFound Then
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0406"), Auto_Renamed))
                        'Generate Sundry Credit Entry
                        Particulars = "Charges Voucher Against A/c:" & AcNo & ",Against Rec# " & Auto_Renamed
                        ' Particulars was set just above, while AcNo and Auto_Renamed still held
                        ' the debit leg's values. The credit voucher therefore names the loan
                        ' account and the debit voucher's number.
                        Auto_Renamed = 0
                        ' The credit leg keeps the debit's amount, date, branch, TrnType, operator
                        ' and node, changing only the account, side, voucher type and
                        ' SystemGenerated.
                        AcNo = dblPrincipleAc
                        CrDr = TransactionNatureEnum.Credit
                        VoucherType = VoucherTypesEnum.TransferVoucher
                        SystemGenerated = 1
                        TrnProcessType = TransProcessEnum.AutomaticTransaction
                        If Not IsValid() Then
                            MarkLoanCharges = False
                            Exit Function
                        End If
                        blnFound = InsertUpdateRecord(DataUpdateEnum.Insert)
                        If blnFound Then
                            RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0408"), Auto_Renamed))
                            RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0516"), ScrollID))
                        Else
                            ' If the credit insert fails, the debit voucher already inserted
                            ' remains.
                            MarkLoanCharges = False
                            ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0409") & "|"
                        End If
                    Else
                        MarkLoanCharges = False
                        ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0410") & "|"
                    End If
                Else
                    MarkLoanCharges = False

                    ' The status text from charge generation takes precedence. Without it, a zero
                    ' principle account and a zero computed charge each add their own message.
                    If SDGenerationStat <> "" Then
                        ErrorStr = SDGenerationStat & "|"
                    Else
                        If dblPrincipleAc = 0 Then
                            ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0411") & "|"
                        End If
                        If crAmount = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0412") & "|"
                        End If
                    End If
                End If
            End If
            objLoan = Nothing
        Catch ex As Exception
            MarkLoanCharges = False
        End Try
LastLine:

    End Function
    ''' <summary>
    ''' Computes the charge for charge code 801 on an account. GetFunctionType chooses the
    ''' calculation, fills AcTypework and the P&amp;L account, and that account is returned through
    ''' dblReturnPLAc. Each known function type maps to one bChargeCalc method. ChgIndModuleCalc
    ''' copies the calculator's error and returns 0, and any other type or a caught exception also
    ''' yields 0.
    ''' </summary>
    Private Function getFundsSweepChgs(ByVal dblAcNo As Double, ByVal lgBranchId As Integer, ByVal vTrnDate As Object, ByVal crTrnAmount As Object, ByRef dblReturnPLAc As Object) As Decimal
        Dim ChgCalFunc As ChgCalFunction
        Dim dblPAc As Double
        Dim objChgCal As New bChargeCalc
        Dim ChkWorkSpace As String = ""
        Dim AcTypework As String = ""


        Try
            objChgCal = New bChargeCalc
            ChgCalFunc = objChgCal.GetFunctionType(dblAcNo, 801, lgBranchId, ChkWorkSpace, AcTypework, dblPAc, 0, 0)
            dblReturnPLAc = dblPAc
            Select Case ChgCalFunc
                Case ChgCalFunction.TransactionCharge
                    ' The transaction amount is passed as both amount arguments.
                    getFundsSweepChgs = objChgCal.TrnChgForAmtnBT(dblAcNo, lgBranchId, AcTypework, 801, crTrnAmount, crTrnAmount, vTrnDate, dblPAc)
                Case ChgCalFunction.AccountTypeCharge
                    getFundsSweepChgs = objChgCal.TrnChgForAmtTypeOnly(dblAcNo, lgBranchId, AcTypework, 801, crTrnAmount, vTrnDate, dblPAc)
                Case ChgCalFunction.BaseTypeCharge
                    getFundsSweepChgs = objChgCal.TrnChgForBaseTypeOnly(dblAcNo, lgBranchId, AcTypework, 801, crTrnAmount, vTrnDate, dblPAc)
                Case ChgCalFunction.Flat
                    getFundsSweepChgs = objChgCal.TrnChgForFlat(dblAcNo, lgBranchId, AcTypework, 801, vTrnDate, dblPAc, 0D, "", "")
                Case ChgCalFunction.ChgIndModuleCalc
                    ErrorStr = objChgCal.ErrorStr
                    getFundsSweepChgs = 0
            End Select
            objChgCal = Nothing
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Records in a special-transaction row whether ChequeNumber matches a constituent bank
    ''' DD/cheque instrument. The current Auto_Renamed, TrnDate, BranchCode and ScrollID are used,
    ''' so it belongs right after the voucher insert.
    ''' </summary>
    Private Function UpdateTrnSplForConstBankDDChq() As Boolean
        Dim objConst As bConstituentDDChq

        Try
            objConst = New bConstituentDDChq
            objConst = New bConstituentDDChq
            UpdateTrnSplForConstBankDDChq = True
            If objConst.GetRecordByInstrumentNumber(ChequeNumber) Then
                MySplTrnObj = New bTrnSpl
                With MySplTrnObj
                    .TrnNo = Auto_Renamed
                    .TrnDate = TrnDate
                    .BranchCode = BranchCode
                    .ScrollID = ScrollID
                    ' For example, a found instrument of 5000 on a 4800 voucher gives "1",
                    ' "Found", "5000" and "4800", joined by Chr(28).
                    .Particulars = "1" & Chr(28) & "Found" & Chr(28) & objConst.InstrumentAmount & Chr(28) & Amount
                    .Status = 1
                End With
            Else
                With MySplTrnObj
                    .TrnNo = Auto_Renamed
                    .TrnDate = TrnDate
                    .BranchCode = BranchCode
                    .ScrollID = ScrollID
                    ' When no instrument is found, the instrument amount field is written as 0.
                    .Particulars = "1" & Chr(28) & "NotFound" & Chr(28) & 0 & Chr(28) & Amount
                    .Status = 1
                End With
            End If
            With MySplTrnObj
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            objConst = Nothing
        Catch ex As Exception

        End Try
    End Function


End Class
