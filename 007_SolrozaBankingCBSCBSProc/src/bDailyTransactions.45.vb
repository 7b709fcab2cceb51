' Posts the charge vouchers raised when a daily deposit is closed early: a closing charge, a
' penalty charge and a stationary charge. Each method runs only when the current instance's
' VoucherType is ClosingTypeATM; otherwise it returns True and posts nothing. Each one reads a
' charges account from configuration, then uses one new bDailyTransactions object to insert a
' debit on the customer's deposit and a credit on that account. Both legs copy branch, date,
' supervisor, scroll and batch from the current instance and the deposit number from
' Accounts.DepositMaster. Missing configuration returns False with ErrorStr set, and exceptions
' are rethrown wrapped.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bDailyTransactions
	Inherits BusinessCommon
	Implements IDisposable

    ''' <summary>
    ''' Charges the whole old working balance of the deposit. The credit account comes from the
    ''' account-type record for mvarAcType and mvarCurrencyCode.
    ''' </summary>
    Public Function GenerateDailyDepoPaymentChargesVouchers() As Boolean
        Dim clsAccountType As bAccountType
        Dim mvarClosingChargesAccount As Double
        Dim clsDailyTrans As bDailyTransactions
        Try
            ' Any other voucher type counts as success, so a caller can run all three generators
            ' in sequence without checking the type first.
            If VoucherType <> VoucherTypesEnum.ClosingTypeATM Then GenerateDailyDepoPaymentChargesVouchers = True : Exit Function
            ' If the old balance is zero or negative there is nothing to charge, and that also
            ' counts as success.
            If mvarOldWorkingBalance <= 0 Then GenerateDailyDepoPaymentChargesVouchers = True : Exit Function
            clsAccountType = New bAccountType
            clsAccountType.GetRecord(mvarAcType, mvarCurrencyCode)
            mvarClosingChargesAccount = clsAccountType.AccountClosingChargesAccount
            clsAccountType = Nothing
            ' Exiting here without assigning the result returns the Boolean default, False, and
            ' the caller reads the reason from ErrorStr.
            If mvarClosingChargesAccount <= 0 Then
                ErrorStr = "Account closing charges a/c no not set"
                Exit Function
            End If

            ' A separate instance is used so that setting the voucher fields does not overwrite
            ' the state of the transaction being processed.
            clsDailyTrans = New bDailyTransactions
            With clsDailyTrans

                .BranchCode = mvarBranchCode
                .TrnDate = mvarTrnDate
                .Amount = mvarOldWorkingBalance
                .AcNo = mvarAcNo
                .DepositNumber = Accounts.DepositMaster.DepositNumber
                .CrDr = TransactionNatureEnum.Debit
                .TrnType = TransactionTypeEnum.CBSTransfer
                .TrnProcessType = TransProcessEnum.CBSPostings
                .VoucherTakenFrom = ModuleTypesEnum.TermDepositModule
                .VoucherType = VoucherTypesEnum.TDClosing
                .EntryNode = mvarAuthorisationNode
                .EntryTime = Date.Now
                .OperatorID = mvarSupervisor
                .AuthorisationNode = mvarAuthorisationNode
                .AuthorisationTime = Date.Now
                .Supervisor = mvarSupervisor
                .ChequeDate = mvarTrnDate
                .Particulars = "Daily Deposit Premature Payment Charges"

                .SystemGenerated = 1
                .ScrollID = mvarScrollID
                .TDBatchNumber = mvarTDBatchNumber

                ' This validation runs before any insert, so a failure here writes nothing.
                If Not .IsValid Then ErrorStr = clsDailyTrans.ErrorStr : GenerateDailyDepoPaymentChargesVouchers = False : Exit Function
                .InsertUpdateRecord(DataUpdateEnum.Insert)

                ' The same object is reused for the credit leg. Amount, date, scroll and batch
                ' carry over unchanged, so the credit always equals the debit.
                .AcNo = mvarClosingChargesAccount
                .CrDr = TransactionNatureEnum.Credit
                ' The credit goes to a ledger account rather than a deposit, so no deposit number
                ' is attached.
                .DepositNumber = 0
                ' For example, account 1234 with deposit 5 gives "Daily Deposit Premature Payment
                ' Charges 1234/5", which links the ledger entry back to the deposit.
                .Particulars = "Daily Deposit Premature Payment Charges " & CStr(Accounts.DepositMaster.Acno) & "/" & CStr(Accounts.DepositMaster.DepositNumber)

                If Not .IsValid Then ErrorStr = clsDailyTrans.ErrorStr : GenerateDailyDepoPaymentChargesVouchers = False : Exit Function
                .InsertUpdateRecord(DataUpdateEnum.Insert)

            End With

            GenerateDailyDepoPaymentChargesVouchers = True
            Exit Function
        Catch ex As Exception
            ' Wraps the exception with the method and module names so the failure can be traced to
            ' this generator.
            Throw LANVOVEXError(ex, "GenerateDailyDepoPaymentChargesVouchers", g_modName)
        Finally
            ' Finally also runs on each early Exit Function, so the posting object is released on
            ' every path.
            clsDailyTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts the PenaltyCharges amount. The credit account is read from the daily-deposit control
    ''' record of the account's scheme.
    ''' </summary>
    Public Function GenerateDailyDepoPaymentPenaltyChargesVouchers() As Boolean
        Dim clsDailyDepoControl As bDailyDepositControl
        Dim clsDailyTrans As bDailyTransactions
        Try
            If VoucherType <> VoucherTypesEnum.ClosingTypeATM Then GenerateDailyDepoPaymentPenaltyChargesVouchers = True : Exit Function
            ' A DBNull penalty is treated as 0. Unlike a zero balance in the closing charge, a
            ' zero or negative penalty is reported as an error.
            If IIf(IsDBNull(PenaltyCharges), 0, PenaltyCharges) <= 0 Then
                ErrorStr = "Penalty charges Amount no not set"
                Exit Function
            End If

            clsDailyDepoControl = New bDailyDepositControl
            ' The scheme code is the three characters at positions 5 to 7 of the account number.
            ' For example, "0012045000123" gives "045", and Val and CShort turn that into 45.
            ' Non-numeric text there becomes 0.
            clsDailyDepoControl.GetRecordByAccountType(CShort(Val(Mid(mvarAcNo, 5, 3))), GetRecordConditionEnum.GetSchemeRecord, GetRecordReasonEnum.ForViewing, Nothing)
            If Not IsNothing(clsDailyDepoControl) Then
                ' The control record must hold a positive PremPtyRecPLAc, because it becomes the
                ' credit account for this posting.
                If IIf(IsDBNull(clsDailyDepoControl.PremPtyRecPLAc), 0, clsDailyDepoControl.PremPtyRecPLAc) <= 0 Then
                    ErrorStr = "Penalty charges a/c no not set"
                    Exit Function
                End If
                clsDailyTrans = New bDailyTransactions
                With clsDailyTrans

                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    ' The amount is posted exactly as held in PenaltyCharges, with no rounding or
                    ' capping here.
                    .Amount = PenaltyCharges
                    .AcNo = mvarAcNo
                    .DepositNumber = Accounts.DepositMaster.DepositNumber
                    .CrDr = TransactionNatureEnum.Debit
                    .TrnType = TransactionTypeEnum.CBSTransfer
                    .TrnProcessType = TransProcessEnum.CBSPostings
                    .VoucherTakenFrom = ModuleTypesEnum.TermDepositModule
                    .VoucherType = VoucherTypesEnum.TDClosing
                    .EntryNode = mvarAuthorisationNode
                    .EntryTime = Date.Now
                    .OperatorID = mvarSupervisor
                    .AuthorisationNode = mvarAuthorisationNode
                    .AuthorisationTime = Date.Now
                    .Supervisor = mvarSupervisor
                    .ChequeDate = mvarTrnDate
                    .Particulars = "Daily Deposit Premature Penalty Charges"

                    .SystemGenerated = 1
                    .ScrollID = mvarScrollID
                    .TDBatchNumber = mvarTDBatchNumber

                    If Not .IsValid Then ErrorStr = clsDailyTrans.ErrorStr : GenerateDailyDepoPaymentPenaltyChargesVouchers = False : Exit Function
                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                    ' After the debit has been inserted, only the account, side, deposit number
                    ' and particulars change for the credit leg.
                    .AcNo = clsDailyDepoControl.PremPtyRecPLAc
                    .CrDr = TransactionNatureEnum.Credit
                    .DepositNumber = 0
                    .Particulars = "Daily Deposit Premature Penalty Charges " & CStr(Accounts.DepositMaster.Acno) & "/" & CStr(Accounts.DepositMaster.DepositNumber)

                    If Not .IsValid Then ErrorStr = clsDailyTrans.ErrorStr : GenerateDailyDepoPaymentPenaltyChargesVouchers = False : Exit Function
                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                End With
            Else
                Exit Function
            End If
            GenerateDailyDepoPaymentPenaltyChargesVouchers = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateDailyDepoPaymentPenaltyChargesVouchers", g_modName)
        Finally
            clsDailyTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as the penalty generator but posts StationaryCharges. It credits the
    ''' same PremPtyRecPLAc account from the scheme's control record.
    ''' </summary>
    Public Function GenerateDailyDepoPaymentStationaryChargesVouchers() As Boolean
        Dim clsDailyDepoControl As bDailyDepositControl
        Dim clsDailyTrans As bDailyTransactions
        Try
            If VoucherType <> VoucherTypesEnum.ClosingTypeATM Then GenerateDailyDepoPaymentStationaryChargesVouchers = True : Exit Function
            ' As with the penalty, a DBNull or non-positive amount is an error, and the function
            ' returns the default False.
            If IIf(IsDBNull(StationaryCharges), 0, StationaryCharges) <= 0 Then
                ErrorStr = "Stationary charges Amount no not set"
                Exit Function
            End If
            clsDailyDepoControl = New bDailyDepositControl
            ' Uses the same scheme lookup from characters 5 to 7 of the account number as the
            ' penalty generator.
            clsDailyDepoControl.GetRecordByAccountType(CShort(Val(Mid(mvarAcNo, 5, 3))), GetRecordConditionEnum.GetSchemeRecord, GetRecordReasonEnum.ForViewing, Nothing)
            If Not IsNothing(clsDailyDepoControl) Then
                ' The stationary credit account comes from the same control-record field as the
                ' penalty credit, so both charges need it set.
                If IIf(IsDBNull(clsDailyDepoControl.PremPtyRecPLAc), 0, clsDailyDepoControl.PremPtyRecPLAc) <= 0 Then
                    ErrorStr = "Stationary charges a/c no not set"
                    Exit Function
                End If
                clsDailyTrans = New bDailyTransactions
                With clsDailyTrans

                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .Amount = StationaryCharges
                    .AcNo = mvarAcNo
                    .DepositNumber = Accounts.DepositMaster.DepositNumber
                    .CrDr = TransactionNatureEnum.Debit
                    .TrnType = TransactionTypeEnum.CBSTransfer
                    .TrnProcessType = TransProcessEnum.CBSPostings
                    .VoucherTakenFrom = ModuleTypesEnum.TermDepositModule
                    .VoucherType = VoucherTypesEnum.TDClosing
                    .EntryNode = mvarAuthorisationNode
                    .EntryTime = Date.Now
                    .OperatorID = mvarSupervisor
                    .AuthorisationNode = mvarAuthorisationNode
                    .AuthorisationTime = Date.Now
                    .Supervisor = mvarSupervisor
                    .ChequeDate = mvarTrnDate
                    .Particulars = "Daily Deposit Premature Stationary Charges"

                    .SystemGenerated = 1
                    .ScrollID = mvarScrollID
                    .TDBatchNumber = mvarTDBatchNumber

                    ' Validation failure stops the posting before the debit is inserted.
                    If Not .IsValid Then ErrorStr = clsDailyTrans.ErrorStr : GenerateDailyDepoPaymentStationaryChargesVouchers = False : Exit Function
                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                    ' The credit goes to the control record's PremPtyRecPLAc, with the amount
                    ' carried over from the debit.
                    .AcNo = clsDailyDepoControl.PremPtyRecPLAc
                    .CrDr = TransactionNatureEnum.Credit
                    .DepositNumber = 0
                    .Particulars = "Daily Deposit Premature Stationary Charges " & CStr(Accounts.DepositMaster.Acno) & "/" & CStr(Accounts.DepositMaster.DepositNumber)

                    If Not .IsValid Then ErrorStr = clsDailyTrans.ErrorStr : GenerateDailyDepoPaymentStationaryChargesVouchers = False : Exit Function
                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                End With
            Else
                Exit Function
            End If

            ' True is reached only after both legs have been inserted.
            GenerateDailyDepoPaymentStationaryChargesVouchers = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateDailyDepoPaymentStationaryChargesVouchers", g_modName)
        Finally
            clsDailyTrans = Nothing
        End Try
    End Function

End Class
