' Holds a single clearing transaction as properties and moves it to and from the first row of the
' rsMain table, which the dClearingTransactions data layer loads and saves. GetRecord loads a row,
' copies it into the properties with FillProperties, prepares transaction options and multi-credit
' lines, and then validates. InsertUpdateRecord works the other way: it derives the working date,
' running numbers and currency amounts, applies the pass or reject flags, writes the properties
' back with FillRs and saves them. After a save it reloads the properties and, for multi-credit
' entries, adds their credit lines. FillRs needs rsMain to already hold a row, which comes either
' from GetRecord or from the row that InsertUpdateRecord adds.
Option Strict Off
Option Explicit On
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bClearingTransactions : Inherits BusinessCommon
    ''' <summary>
    ''' Two public arrays of seven Object slots each, indexed 0 to 6, because a VB array declaration
    ''' gives the upper bound rather than the length.
    ''' </summary>
    Public vrTotClgTpChq(6) As Object
    Public vrTotClgTpAmt(6) As Object

#Region " Common Methods - InsertUpdate, Get / Fill recordset, Clear "
    ''' <summary>
    ''' Copies every property into rsMain.Rows(0), so rsMain must already contain a row. Most
    ''' columns turn a "not set" value into DBNull: a zero number, an empty string or a null date is
    ''' stored as absent. For example, Amount 0 becomes DBNull, while columns written directly, such
    ''' as Status, Authorised or LockTrn, store 0 as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("TrnDate") = IIf(Not IsDateNull(TrnDate), TrnDate, DBNull.Value)
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("Acno") = Acno
                .Rows(0).Item("DepositNumber") = DepositNumber
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Type") = IIf(TrnType = 0, DBNull.Value, TrnType)
                .Rows(0).Item("ClgType") = IIf(ClgType = 0, DBNull.Value, ClgType)
                .Rows(0).Item("CrDr") = IIf(CrDr = 0, DBNull.Value, CrDr)
                .Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Rows(0).Item("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
                .Rows(0).Item("ClgBranch") = ClgBranch
                .Rows(0).Item("CreditMultiIndicator") = CreditMultiIndicator
                .Rows(0).Item("Marking") = IIf(Marking = 0, DBNull.Value, Marking)
                .Rows(0).Item("ReasonCode") = ReasonCode
                .Rows(0).Item("ReturnIndicator") = ReturnIndicator
                .Rows(0).Item("ReturnCharges") = IIf(ReturnCharges = 0, DBNull.Value, ReturnCharges)
                .Rows(0).Item("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                .Rows(0).Item("DrawerName") = IIf(drawername = "", DBNull.Value, drawername)
                .Rows(0).Item("LocalHome") = IIf(LocalHome = 0, DBNull.Value, LocalHome)
                .Rows(0).Item("AcType") = IIf(AcType = 0, DBNull.Value, AcType)
                .Rows(0).Item("LedgerNumber") = IIf(LedgerNumber = 0, DBNull.Value, LedgerNumber)
                .Rows(0).Item("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
                .Rows(0).Item("ChequeAlpha") = IIf(ChequeAlpha = "", DBNull.Value, ChequeAlpha)
                .Rows(0).Item("ChequeDate") = IIf(Not IsDateNull(ChequeDate), ChequeDate, DBNull.Value)
                .Rows(0).Item("GovtHead") = IIf(GovtHead = 0, DBNull.Value, GovtHead)
                .Rows(0).Item("GovtSubHead") = IIf(GovtSubHead = 0, DBNull.Value, GovtSubHead)
                .Rows(0).Item("RefNo") = IIf(RefNo = "", DBNull.Value, RefNo)
                .Rows(0).Item("RefDesc") = IIf(RefDesc = "", DBNull.Value, RefDesc)
                .Rows(0).Item("PartyName") = IIf(PartyName = "", DBNull.Value, PartyName)
                .Rows(0).Item("PassingIndicator") = IIf(PassingIndicator = 0, DBNull.Value, PassingIndicator)
                .Rows(0).Item("LoanAdjIndicator") = IIf(LoanAdjIndicator = 0, DBNull.Value, LoanAdjIndicator)
                .Rows(0).Item("FriTransIndicator") = IIf(FriTransIndicator = 0, DBNull.Value, FriTransIndicator)
                .Rows(0).Item("VoucherNumber") = IIf(VoucherNumber = 0, DBNull.Value, VoucherNumber)
                .Rows(0).Item("VoucherTakenFrom") = IIf(VoucherTakenFrom = 0, DBNull.Value, VoucherTakenFrom)
                .Rows(0).Item("VoucherType") = IIf(VoucherType = 0, DBNull.Value, VoucherType)
                .Rows(0).Item("ScrollID") = IIf(ScrollID = 0, DBNull.Value, ScrollID)
                .Rows(0).Item("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
                .Rows(0).Item("AdviceFlag") = IIf(AdviceFlag = 0, DBNull.Value, AdviceFlag)
                .Rows(0).Item("SystemGenerated") = IIf(SystemGenerated = 0, DBNull.Value, SystemGenerated)
                .Rows(0).Item("CorrectionInd") = IIf(CorrectionInd = 0, DBNull.Value, CorrectionInd)
                .Rows(0).Item("CorrectionTime") = IIf(IsNothing(CorrectionTime), DBNull.Value, CorrectionTime)
                .Rows(0).Item("CorrectionOperator") = IIf(CorrectionOperator = 0, DBNull.Value, CorrectionOperator)
                .Rows(0).Item("CorrectionAuthoriser") = IIf(CorrectionAuthoriser = 0, DBNull.Value, CorrectionAuthoriser)
                .Rows(0).Item("CorrectionNode") = IIf(CorrectionNode = 0, DBNull.Value, CorrectionNode)
                .Rows(0).Item("ValueDate") = IIf(Not IsDateNull(ValueDate), ValueDate, DBNull.Value)
                ' This mapping goes the other way from its neighbours: a DBNull ValueAuto is
                ' stored as 0 rather than kept null.
                .Rows(0).Item("ValueAuto") = IIf(IsDBNull(ValueAuto), 0, ValueAuto)
                .Rows(0).Item("PrintedInPassBook") = IIf(PrintedInPassBook = 0, DBNull.Value, PrintedInPassBook)
                .Rows(0).Item("LockTrn") = LockTrn
                .Rows(0).Item("EntryTime") = IIf(IsDateNull(EntryTime), DBNull.Value, EntryTime)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0).Item("AuthorisationTime") = IIf(IsDateNull(AuthorisationTime), DBNull.Value, AuthorisationTime)
                .Rows(0).Item("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
                .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = Authorised
                ' A channel ID or sub-ID that is Nothing is stored as 0, not DBNull, so these
                ' columns always receive a number.
                .Rows(0).Item("ChannelID") = IIf(IsNothing(mvarChannelID), 0, mvarChannelID)
                .Rows(0).Item("ChannelSubID") = IIf(IsNothing(mvarChannelSubID), 0, mvarChannelSubID)
                .Rows(0).Item("LotNo") = LotNo
                .Rows(0).Item("LotDate") = IIf(Not IsDateNull(LotDate), LotDate, DBNull.Value)
                .Rows(0).Item("LotMerged") = LotMerged
                .Rows(0).Item("RejectCode") = IIf(RejectCode = 0, DBNull.Value, RejectCode)
                .Rows(0).Item("LoanRecPrinciple") = LoanRecPrinciple
                .Rows(0).Item("LoanRecCharges") = LoanRecCharges
                .Rows(0).Item("LoanRecPenal") = LoanRecPenal
                .Rows(0).Item("LoanRecInterest") = LoanRecInterest
                .Rows(0).Item("UtilServiceType") = IIf(UtilServiceType = 0, DBNull.Value, UtilServiceType)
                .Rows(0).Item("UtilBillNo") = IIf(UtilBillNo = "", DBNull.Value, UtilBillNo)
                .Rows(0).Item("UtilBillDate") = IIf(Not IsDateNull(UtilBillDate), UtilBillDate, DBNull.Value)
                .Rows(0).Item("UtilRefDate") = IIf(Not IsDateNull(UtilRefDate), UtilRefDate, DBNull.Value)
                .Rows(0).Item("GovtFromDate") = IIf(Not IsDateNull(GovtFromDate), GovtFromDate, DBNull.Value)
                .Rows(0).Item("GovtToDate") = IIf(Not IsDateNull(GovtToDate), GovtToDate, DBNull.Value)
                .Rows(0).Item("FundsTrf") = mvarFundsTrf
                .Rows(0).Item("ReturnPattern") = IIf(ReturnPattern = "", DBNull.Value, ReturnPattern)
                .Rows(0).Item("ReturnSubPattern") = IIf(ReturnSubPattern = "", DBNull.Value, ReturnSubPattern)
                .Rows(0).Item("DeleteFlag") = mvarDeleteFlag
                .Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0).Item("CurrencyRate") = mvarCurrencyRate
                .Rows(0).Item("CurrencyAmount") = mvarCurrencyAmount
                .Rows(0).Item("CTSAuto") = mvarCTSAuto
                .Rows(0).Item("FDBookingAuto") = mvarFDBookingAuto
            End With
        Catch ex As Exception
            ' Any failure is wrapped with the method name and module name, so the caller gets a
            ' single error type.
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region
#Region " Public Functions & Procedures"

    ''' <summary>
    ''' Pass/reject flags read by InsertUpdateRecord. Pass alone marks the entry authorised, reject
    ''' alone marks it deleted and authorised, and both or neither leave authorisation unchanged.
    ''' Setting either flag also stops multiple-credit lines from being added after the save.
    ''' </summary>
    Public blnPass As Boolean = False
    Public blnReject As Boolean = False
    ''' <summary>
    ''' GetRecord fills this collection when the loaded entry has CreditMultiIndicator 1.
    ''' </summary>
    Dim ObjTrnClgMultipleCrColl As New bTrnClgMultipleCreditColl   'active or Locked items
    Dim ObjMultipleChq As New bMultipleChqBookingClg
    ''' <summary>
    ''' Loads the entry identified by AutoNo, TrnDate and BranchID into rsMain and the properties.
    ''' It returns False when no row is found or when validation fails for a checked voucher type.
    ''' </summary>
    Public Function GetRecord(ByRef AutoNo As Integer, ByRef TrnDate As Object, ByRef BranchID As Integer) As Boolean
        Dim rsClg As CBSData.dClearingTransactions
        Try
            rsClg = New CBSData.dClearingTransactions
            rsMain = rsClg.GetRecord(AutoNo, TrnDate, BranchID, Nothing)
            ' Under Option Strict Off the row count converts to a Boolean. A count of zero skips
            ' everything, leaving the function at its default of False.
            If rsMain.Rows.Count Then
                GetRecord = True
                FillProperties()
                ' For these two Post_Credit modes the entry is returned as found (True), with no
                ' option setup, no multi-credit load and no validation.
                If Not Post_Credit = ClearingPostCreditEnum.RejectBalnceAddtoMaxcredit AndAlso Post_Credit <> ClearingPostCreditEnum.LockPassLaterAddtoMaxcredit Then
                    If Not setToDelete Then setMyTrnOption()
                    If CreditMultiIndicator = 1 Then
                        ' Loads the separate credit lines for a multi-credit entry.
                        ObjTrnClgMultipleCrColl.GetRecords(BranchID, AutoNo, TrnDate)
                    End If
                    If Me.CreditMultiIndicator = 1 Then
                        ' A multi-credit entry is validated with IsValid(1), except for these
                        ' voucher types, including the literal 1027, which are returned without
                        ' checking.
                        If mvarVoucherType <> VoucherTypesEnum.ReverseCurrency AndAlso mvarVoucherType <> 1027 AndAlso mvarVoucherType <> VoucherTypesEnum.ClearingInstChq AndAlso mvarVoucherType <> VoucherTypesEnum.ChequeDischarge Then
                            If Not Me.IsValid(1) Then
                                GetRecord = False
                            End If
                        End If
                    Else
                        ' A single-credit entry uses IsValid(Nothing), and its list of skipped
                        ' voucher types also includes ClearingInstrument.
                        If mvarVoucherType <> VoucherTypesEnum.ReverseCurrency AndAlso mvarVoucherType <> 1027 AndAlso mvarVoucherType <> VoucherTypesEnum.ClearingInstChq AndAlso mvarVoucherType <> VoucherTypesEnum.ChequeDischarge AndAlso mvarVoucherType <> VoucherTypesEnum.ClearingInstrument Then
                            If Not Me.IsValid(Nothing) Then
                                GetRecord = False
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' Drops the data-layer object on every exit, including when an error is rethrown.
            rsClg = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties. Insert derives the date, numbers, credit nature and currency
    ''' fields first, while an update in holiday mode re-derives only the currency amounts. It
    ''' returns False when there is no working date, when the data-layer save fails, or when adding
    ''' multiple-credit lines fails.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim rsClg As dClearingTransactions
        Dim rsRun As dRunningNumbers
        Dim mrsRow As DataRow
        Dim mCurrencyCode As String = ""
        Dim mAcCurrencyCode As String
        Dim AccountType As Short

        Try
            rsClg = New dClearingTransactions
            ' Or evaluates both sides. An insert always starts from a fresh table, and an update
            ' reuses the table left by an earlier GetRecord.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then

                rsRun = New dRunningNumbers
                WorkingDate = FetchWorkingDate(BranchCode)
                ' Without a working date nothing is written; the message is left in ErrorStr and
                ' the method returns False.
                If IsDateNull(WorkingDate) Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0296")
                    InsertUpdateRecord = False
                    Exit Function
                End If

                ' The account type comes from the class's default indexed member, looked up with
                ' the account number.
                mvarAcType = Me(Acno)
                'Currency Transactions
                If mCurrencyCode = "" Then
                    ' mCurrencyCode was just declared as empty, so the branch base currency is
                    ' always used here.
                    mCurrencyCode = gBranchBaseCurrency(mvarBranchCode)
                End If

                TrnDate = WorkingDate

                ' Runs a lookup for AutoNo 0 only to get rsMain's columns, and ignores the Boolean
                ' result. FillRs writes Rows(0), so the row added next must be the only row.
                GetRecord(0, TrnDate, BranchCode)

                mrsRow = rsMain.NewRow
                rsMain.Rows.Add(mrsRow)
                'Numbers by Data Layer
                mvarScrollID = rsRun.NextNumber(Enums.EnumClass.RunningNumbersEnum.CRClgScroll)
                ' Each insert draws fresh values from the CRClgScroll and TDBatchNumber
                ' running-number sequences.
                mvarTDBatchNumber = rsRun.NextNumber(Enums.EnumClass.RunningNumbersEnum.TDBatchNumber)
                ' Every inserted entry is a clearing credit to the party: PostClearing posts it with
                ' this CrDr and a return debits it back. Instruments_Credit entries keep the status
                ' the caller set, and all others start Active.
                CrDr = TransactionNatureEnum.ClearingCredit
                If Not TrnType = ClearingTypesEnum.Instruments_Credit Then
                    Status = TransactionStatusEnum.Active
                End If
                TrnDate = WorkingDate
                ' Entry time is the machine clock, while TrnDate is the branch working date.
                EntryTime = Now()

                ' An account of another city marks the entry as a funds transfer. Otherwise
                ' FundsTrf keeps its current value.
                If IsTrnOfOtherCity(Acno, BranchCode) Then FundsTrf = 1

                AccountType = gBaseType(mvarAcno)
                mAcCurrencyCode = gAcCurrency(mvarAcno)

                ' An entry that is already authorised is recorded in the account's own currency at
                ' rate 1. For example, Amount 500 gives CurrencyAmount 500.
                If mvarAuthorised = AuthorisedEnum.Authorised Then
                    mvarCurrencyCode = mAcCurrencyCode
                    mvarCurrencyAmount = mvarAmount
                    mvarCurrencyRate = 1
                End If
                ' Backdated and holiday entries with no currency set fall back to the branch base
                ' currency.
                If (TrnProcessType = TransProcessEnum.Backdated Or TrnProcessType = TransProcessEnum.Holiday) AndAlso mvarCurrencyCode = "" Then
                    mvarCurrencyCode = mCurrencyCode
                End If

                ' In a backdated entry whose currency differs from the account's, CurrencyAmount
                ' keeps the entered amount and Amount becomes the value converted into the account
                ' currency. When the currencies match, both amounts are equal at rate 1.
                If TrnProcessType = TransProcessEnum.Backdated Then
                    If Not mvarCurrencyCode = mAcCurrencyCode Then
                        mvarCurrencyAmount = mvarAmount
                        mvarAmount = GetTransAmtConverToAcCurrency(mvarAmount, mCurrencyCode, mvarCurrencyCode, mAcCurrencyCode, mvarCurrencyRate)
                    Else
                        mvarCurrencyRate = 1
                        mvarCurrencyAmount = mvarAmount
                    End If
                End If

            ElseIf TrnProcessType = TransProcessEnum.Holiday Then
                ' Holiday-mode updates repeat the conversion. The amount entered in the
                ' transaction currency becomes CurrencyAmount, and Amount is recomputed in the
                ' account currency only when the two currencies differ.
                If mCurrencyCode = "" Then
                    mCurrencyCode = gBranchBaseCurrency(mvarBranchCode)
                End If
                mAcCurrencyCode = gAcCurrency(mvarAcno)
                If mAcCurrencyCode = mvarCurrencyCode Then
                    mvarCurrencyAmount = mvarAmount
                Else
                    mvarCurrencyAmount = mvarAmount
                    mvarAmount = GetTransAmtConverToAcCurrency(mvarCurrencyAmount, mCurrencyCode, mvarCurrencyCode, mAcCurrencyCode, mvarCurrencyRate)
                End If
            End If
            'Changes by End User
            If blnPass = True And blnReject = False Then
                ' Pass stamps the authorisation time. Reject instead deletes the entry, marks it
                ' authorised, and stamps the correction time.
                Authorised = AuthorisedEnum.Authorised
                AuthorisationTime = Now()
            ElseIf blnReject = True And blnPass = False Then
                Status = TransactionStatusEnum.Deleted
                Authorised = AuthorisedEnum.Authorised
                CorrectionTime = Now()
            End If


            ' Everything derived above must be set before this copy into Rows(0), because the save
            ' writes only what is in rsMain.
            FillRs()

            ' A failed save ends the method at once with False, before any multiple-credit lines
            ' are written.
            InsertUpdateRecord = rsClg.InsertUpdateRecord(rsMain)

            If Not InsertUpdateRecord Then Exit Function
            ' Reloads the properties from the saved row so that later steps see the stored values.
            FillProperties()
            If Not setToDelete Then
                If Not TrnType = ClearingTypesEnum.Instruments_Credit Then
                    If Not blnPass And Not blnReject Then
                        ' Credit lines are added only for a live multi-credit entry: not being
                        ' deleted, not Instruments_Credit, no pass or reject, and Status 0. Their
                        ' result becomes the method's result.
                        If CreditMultiIndicator = 1 And Status = 0 Then
                            InsertUpdateRecord = AddMultipleCrTrns(UpdateMode)
                        End If
                    End If
                End If
            End If
            If Not InsertUpdateRecord Then Exit Function
            InsertUpdateRecord = True
        Catch ex As Exception

            ' The error is wrapped like the other methods' errors, and the data-layer objects are
            ' released in Finally.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsClg = Nothing
            rsRun = Nothing
        End Try
    End Function
#End Region
End Class
