' Keeps one locker-charge record and turns it into accounting entries: a credit to the charge
' income account and, for debit-mode charges, a matching debit to the customer account, with any
' shortfall in the customer's funds parked as a pending charge. GetRecord loads a single row into
' rsMain and FillProperties copies it into the fields. InsertUpdateRecord writes the fields back
' through FillRs and saves the table. PassLockerCharges ties these together for authorisation: it
' loads the row, posts vouchers through GenerateChargesVouchers, then stamps the supervisor
' details and saves. Option Strict Off lets the Object results of IIf narrow straight into the
' typed fields.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bLockerOperationCharges
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed to LANVOVEXError by every method so that wrapped exceptions carry this class's module
    ''' name.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLockerOperationCharges"


    ''' <summary>
    ''' Collects user-facing messages when a method returns False or exits early. Some paths append
    ''' to it and others overwrite it, so callers should read it right after the failing call.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Single-row table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Both
    ''' fill routines read and write only Rows(0), so the table must hold at least one row before
    ''' either runs.
    ''' </summary>
    Dim rsMain As DataTable

    Dim mvarAuto As Integer
    ' ATOINCREMENT
    Dim mvarLockerAcno As Double
    ' Locker Account Number
    Dim mvarLockerType As String
    ' CLIENT DEFINED LOV
    Dim mvarLockerNumber As Integer
    ''' <summary>
    ''' Customer account that pays the charge in debit mode. The pending-charge record is also
    ''' raised against it, and the currency of both voucher legs is taken from it.
    ''' </summary>
    Dim mvarDebitAcno As Double
    ' ACTED AS PANDING A/C NUMBER
    Dim mvarTrnDate As Date
    ' LEAVE EMPTY FOR UPDATION PROCESSING
    Dim mvarBranchCode As Integer
    ' USER INFO
    Dim mvarPatternNo As String
    ' ONE IS OPENING CHARGES AND TWO IS OPERATIONAL CHARGES
    Dim mvarSubPatternNo As String
    ' TO ACCEPT THE WAY FOR WHICH WE HAVE TO DO OPERATION
    Dim mvarAmount As Decimal
    ''' <summary>
    ''' Compared only with TransactionNatureEnum.Debit. Debit means the charge is transferred from
    ''' DebitAcno and posts two voucher legs. Any other value posts a single cash-credit leg to the
    ''' income account.
    ''' </summary>
    Dim mvarCrDr As Short
    Dim mvarTrnType As Integer
    Dim mvarChequeNumber As Integer
    Dim mvarChequeAlpha As String
    Dim mvarChequeDate As Date
    ''' <summary>
    ''' Copied to the locker account through UpdateLockerAccountAdditionalOpr when the charge is
    ''' passed.
    ''' </summary>
    Dim mvarAdditionalOpr As Short
    Dim mvarParticulars As String
    ''' <summary>
    ''' Set to AuthorisedEnum.Authorised by PassLockerCharges on both pass and reject. A record
    ''' already in that state cannot be processed again.
    ''' </summary>
    Dim mvarAuthorised As Short
    ''' <summary>
    ''' PassLockerCharges sets this to 9 when the charge is rejected.
    ''' </summary>
    Dim mvarStatus As Short
    Dim mvarOperatorId As Integer
    Dim mvarEntryTime As Date
    Dim mvarEntryNode As Integer
    Dim mvarSupervisor As Integer
    Dim mvarAuthoNode As Integer
    Dim mvarAuthoTime As Date

    ''' <summary>
    ''' Filled after the income-account voucher is inserted (date, TrnAuto, scroll id and batch
    ''' number), which links this charge to its posted daily transaction.
    ''' </summary>
    Dim mvarDailyTrnDate As Date

    Dim mvarDailyTrnAuto As Integer
    Dim mvarDailyTrnScollId As Integer
    Dim mvarDailyTrnTDBatchId As Integer

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property LockerAcno() As Double
        Get
            LockerAcno = mvarLockerAcno
        End Get
        Set(ByVal Value As Double)
            mvarLockerAcno = Value
        End Set
    End Property

    Public Property LockerType() As String
        Get
            LockerType = mvarLockerType
        End Get
        Set(ByVal Value As String)
            mvarLockerType = Value
        End Set
    End Property

    Public Property LockerNumber() As Integer
        Get
            LockerNumber = mvarLockerNumber
        End Get
        Set(ByVal Value As Integer)
            mvarLockerNumber = Value
        End Set
    End Property

    Public Property DebitAcno() As Double
        Get
            DebitAcno = mvarDebitAcno
        End Get
        Set(ByVal Value As Double)
            mvarDebitAcno = Value
        End Set
    End Property

    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property PatternNo() As String
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As String)
            mvarPatternNo = Value
        End Set
    End Property

    Public Property SubPatternNo() As String
        Get
            SubPatternNo = mvarSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarSubPatternNo = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property

    Public Property TrnType() As Integer
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal Value As Integer)
            mvarTrnType = Value
        End Set
    End Property

    Public Property ChequeNumber() As Integer
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNumber = Value
        End Set
    End Property

    Public Property ChequeAlpha() As String
        Get
            ChequeAlpha = mvarChequeAlpha
        End Get
        Set(ByVal Value As String)
            mvarChequeAlpha = Value
        End Set
    End Property

    Public Property ChequeDate() As Date
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Date)
            mvarChequeDate = Value
        End Set
    End Property

    Public Property AdditionalOpr() As Short
        Get
            AdditionalOpr = mvarAdditionalOpr
        End Get
        Set(ByVal Value As Short)
            mvarAdditionalOpr = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperatorId
        End Get
        Set(ByVal Value As Integer)
            mvarOperatorId = Value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property AuthoTime() As Date
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthoTime = Value
        End Set
    End Property

    Public Property DailyTrnDate() As Date
        Get
            DailyTrnDate = mvarDailyTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarDailyTrnDate = Value
        End Set
    End Property

    Public Property DailyTrnAuto() As Integer
        Get
            DailyTrnAuto = mvarDailyTrnAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyTrnAuto = Value
        End Set
    End Property

    Public Property DailyTrnScollId() As Integer
        Get
            DailyTrnScollId = mvarDailyTrnScollId
        End Get
        Set(ByVal Value As Integer)
            mvarDailyTrnScollId = Value
        End Set
    End Property

    Public Property DailyTrnTDBatchId() As Integer
        Get
            DailyTrnTDBatchId = mvarDailyTrnTDBatchId
        End Get
        Set(ByVal Value As Integer)
            mvarDailyTrnTDBatchId = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies Rows(0) of rsMain into the fields. DBNull becomes 0 or an empty string, and dates go
    ''' through GetDateFromDB. Together with FillRs this makes a stored NULL and a zero or blank
    ''' field equivalent after a load and save.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            mvarLockerAcno = IIf(IsDBNull(.Rows(0).Item("LockerAcno")), 0, .Rows(0).Item("LockerAcno"))
            mvarLockerType = IIf(IsDBNull(.Rows(0).Item("LockerType")), "", .Rows(0).Item("LockerType"))
            mvarLockerNumber = IIf(IsDBNull(.Rows(0).Item("LockerNumber")), 0, .Rows(0).Item("LockerNumber"))
            mvarDebitAcno = IIf(IsDBNull(.Rows(0).Item("DebitAcno")), 0, .Rows(0).Item("DebitAcno"))
            mvarTrnDate = GetDateFromDB(.Rows(0).Item("TrnDate"))
            mvarBranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            mvarPatternNo = IIf(IsDBNull(.Rows(0).Item("PatternNo")), "", .Rows(0).Item("PatternNo"))
            mvarSubPatternNo = IIf(IsDBNull(.Rows(0).Item("SubPatternNo")), "", .Rows(0).Item("SubPatternNo"))
            mvarAmount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
            mvarCrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, .Rows(0).Item("CrDr"))
            mvarTrnType = IIf(IsDBNull(.Rows(0).Item("TrnType")), 0, .Rows(0).Item("TrnType"))
            mvarChequeNumber = IIf(IsDBNull(.Rows(0).Item("ChequeNumber")), 0, .Rows(0).Item("ChequeNumber"))
            mvarChequeAlpha = IIf(IsDBNull(.Rows(0).Item("ChequeAlpha")), "", .Rows(0).Item("ChequeAlpha"))
            mvarChequeDate = GetDateFromDB(.Rows(0).Item("ChequeDate"))
            mvarAdditionalOpr = IIf(IsDBNull(.Rows(0).Item("AdditionalOpr")), 0, .Rows(0).Item("AdditionalOpr"))
            mvarParticulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
            mvarAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            mvarStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            mvarOperatorId = IIf(IsDBNull(.Rows(0).Item("OperatorId")), 0, .Rows(0).Item("OperatorId"))
            mvarEntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))
            mvarEntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            mvarSupervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            mvarAuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
            mvarAuthoTime = GetDateFromDB(.Rows(0).Item("AuthoTime"))
            mvarDailyTrnDate = GetDateFromDB(.Rows(0).Item("DailyTrnDate"))
            mvarDailyTrnAuto = IIf(IsDBNull(.Rows(0).Item("DailyTrnAuto")), 0, .Rows(0).Item("DailyTrnAuto"))
            mvarDailyTrnScollId = IIf(IsDBNull(.Rows(0).Item("DailyTrnScollId")), 0, .Rows(0).Item("DailyTrnScollId"))
            mvarDailyTrnTDBatchId = IIf(IsDBNull(.Rows(0).Item("DailyTrnTDBatchId")), 0, .Rows(0).Item("DailyTrnTDBatchId"))
        End With
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties. A zero numeric field or an empty string is written as DBNull
    ''' because comparing a numeric with Nothing tests for 0. For example, LockerNumber 0 or Amount
    ''' 0 is stored as NULL. Auto and LockerAcno are always written as they stand.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Auto") = mvarAuto
            .Rows(0).Item("LockerAcno") = mvarLockerAcno
            .Rows(0).Item("LockerType") = IIf(mvarLockerType = "", DBNull.Value, mvarLockerType)
            .Rows(0).Item("LockerNumber") = IIf(mvarLockerNumber = Nothing, DBNull.Value, mvarLockerNumber)
            .Rows(0).Item("DebitAcno") = IIf(mvarDebitAcno = Nothing, DBNull.Value, mvarDebitAcno)
            .Rows(0).Item("TrnDate") = GetDateForDB(mvarTrnDate)
            .Rows(0).Item("BranchCode") = IIf(mvarBranchCode = Nothing, DBNull.Value, mvarBranchCode)
            .Rows(0).Item("PatternNo") = IIf(mvarPatternNo = "", DBNull.Value, mvarPatternNo)
            .Rows(0).Item("SubPatternNo") = IIf(mvarSubPatternNo = "", DBNull.Value, mvarSubPatternNo)
            .Rows(0).Item("Amount") = IIf(mvarAmount = Nothing, DBNull.Value, mvarAmount)
            .Rows(0).Item("CrDr") = IIf(mvarCrDr = Nothing, DBNull.Value, mvarCrDr)
            .Rows(0).Item("TrnType") = IIf(mvarTrnType = Nothing, DBNull.Value, mvarTrnType)
            .Rows(0).Item("ChequeNumber") = IIf(mvarChequeNumber = Nothing, DBNull.Value, mvarChequeNumber)
            .Rows(0).Item("ChequeAlpha") = IIf(mvarChequeAlpha = "", DBNull.Value, mvarChequeAlpha)
            .Rows(0).Item("ChequeDate") = GetDateForDB(mvarChequeDate)
            .Rows(0).Item("AdditionalOpr") = IIf(mvarAdditionalOpr = Nothing, DBNull.Value, mvarAdditionalOpr)
            .Rows(0).Item("Particulars") = IIf(mvarParticulars = "", DBNull.Value, mvarParticulars)
            .Rows(0).Item("Authorised") = IIf(mvarAuthorised = Nothing, DBNull.Value, mvarAuthorised)
            .Rows(0).Item("Status") = IIf(mvarStatus = Nothing, DBNull.Value, mvarStatus)
            .Rows(0).Item("OperatorId") = IIf(mvarOperatorId = Nothing, DBNull.Value, mvarOperatorId)
            .Rows(0).Item("EntryTime") = GetDateForDB(mvarEntryTime)
            .Rows(0).Item("EntryNode") = IIf(mvarEntryNode = Nothing, DBNull.Value, mvarEntryNode)
            .Rows(0).Item("Supervisor") = IIf(mvarSupervisor = Nothing, DBNull.Value, mvarSupervisor)
            .Rows(0).Item("AuthoNode") = IIf(mvarAuthoNode = Nothing, DBNull.Value, mvarAuthoNode)
            .Rows(0).Item("AuthoTime") = GetDateForDB(mvarAuthoTime)
            .Rows(0).Item("DailyTrnDate") = GetDateForDB(mvarDailyTrnDate)
            .Rows(0).Item("DailyTrnAuto") = IIf(mvarDailyTrnAuto = Nothing, DBNull.Value, mvarDailyTrnAuto)
            .Rows(0).Item("DailyTrnScollId") = IIf(mvarDailyTrnScollId = Nothing, DBNull.Value, mvarDailyTrnScollId)
            .Rows(0).Item("DailyTrnTDBatchId") = IIf(mvarDailyTrnTDBatchId = Nothing, DBNull.Value, mvarDailyTrnTDBatchId)
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. Otherwise the function
    ''' result keeps its default False and the fields are left unchanged. rsMain is replaced by the
    ''' returned table either way.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int32) As Boolean
        Dim objTrn As dLockerOperationCharges
        Try
            objTrn = New dLockerOperationCharges
            rsMain = objTrn.GetRecord(pAuto)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objTrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Validates the vouchers first, without posting them, so a record that could not be passed is
    ''' never saved. For a new record, or when nothing was loaded yet, GetRecord(0) supplies the
    ''' table structure and a fresh row is appended before FillRs writes the fields.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim mRow As DataRow
        Dim objTrn As dLockerOperationCharges
        Try
            If Not (GenerateChargesVouchers(True)) Then Return False
            objTrn = New dLockerOperationCharges
            ' The non-short-circuit Or evaluates both sides, so UpdateMode is checked even when
            ' rsMain is Nothing.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                mRow = rsMain.NewRow
                rsMain.Rows.Add(mRow)
            End If
            FillRs()
            ' Returns whatever the data layer reports for the save of the whole rsMain table.
            InsertUpdateRecord = objTrn.InsertUpdateRecord(rsMain)
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objTrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects one charge record. Exit Function paths return False with the reason in
    ''' ErrorStr. Passing posts the real vouchers before the record is marked authorised. Rejecting
    ''' only sets Status to 9. Both outcomes then stamp supervisor, node and time and save through
    ''' InsertUpdateRecord, which reruns the voucher validation first.
    ''' </summary>
    Public Function PassLockerCharges(ByVal pAutono As Integer, ByVal pAuthoType As TransactionPassRejectEnum, ByVal pSupervisor As Int32, ByVal pAuthoNode As Integer) As Boolean
        Try

            ' Missing record: the message is appended with a "|" separator rather than replacing
            ' ErrorStr.
            If Not GetRecord(pAutono) Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0243") & "|" : Exit Function
            If Authorised = AuthorisedEnum.Authorised Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0238")
                Exit Function
            End If
            If pAuthoType = TransactionPassRejectEnum.Pass Then
                ' The person who entered the charge cannot pass it. The stored OperatorId must
                ' differ from the supervisor id passed in.
                If OperatorId = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1066")
                    Exit Function
                End If

                ' Called with False, so the vouchers are actually inserted here, before the
                ' authorisation fields are written.
                If Not (GenerateChargesVouchers(False)) Then Exit Function

                Dim objData As New dLockerOperationCharges

                ' Updates the locker account only after voucher posting succeeded, converting the
                ' Double account number with CLng.
                objData.UpdateLockerAccountAdditionalOpr(CLng(LockerAcno), AdditionalOpr)

            ElseIf pAuthoType = TransactionPassRejectEnum.Reject Then
                Status = 9
            End If
            Supervisor = pSupervisor
            Authorised = AuthorisedEnum.Authorised
            AuthoTime = Now
            AuthoNode = pAuthoNode
            ' Saved as an update of the row loaded by GetRecord above, so the new supervisor,
            ' status and time overwrite that row.
            InsertUpdateRecord(DataUpdateEnum.Update)
            PassLockerCharges = True
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "PassLockerCharges", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' With blnValidateOnly True it only checks that both voucher legs would be valid. With False
    ''' it validates first and then inserts them. A charge of 0 is treated as success with nothing
    ''' to post. In debit mode, any part of the charge that DebitAcno cannot fund is first recorded
    ''' as a pending charge.
    ''' </summary>
    Private Function GenerateChargesVouchers(ByVal blnValidateOnly As Boolean) As Boolean
        Dim objChargeCalc As New bChargeCalc
        Dim mPlAcno As Double
        Dim mAmount As Decimal
        Dim mPendingChg As Decimal
        Dim mTrnDate As Date
        Dim objTrn As bDailyTransactions
        Dim objAc As bAccountMaster
        Dim mRevAc As Decimal
        Dim mIsWinTransaction As Boolean = False
        Dim strServiceTaxInfo As String = ""

        Try
            mAmount = Amount
            ' A zero amount skips the pattern lookup, the fund check and every voucher, and
            ' reports success.
            If mAmount = 0 Then GenerateChargesVouchers = True : Exit Function

            'Charges
            If PatternNo <> "" And SubPatternNo <> "" Then
                ' Only when both PatternNo and SubPatternNo are set is the income account looked
                ' up, using charge code 9041. mPlAcno is read back afterwards, and a value of zero
                ' or less means no account was found, which stops with Trn0411. When either
                ' pattern is blank, mPlAcno stays 0.
                objChargeCalc.GetRunTimeChgForPatternSubPattern(LockerAcno, 9041, PatternNo, SubPatternNo, mPlAcno, mvarAmount, mvarAmount, mvarBranchCode, False, False, 0, 0, "", strServiceTaxInfo, 0, False, 0, 0)
                If mPlAcno <= 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0411")
                    Return False
                End If
            End If

            ' Vouchers are dated on the head-office working date, not on TrnDate. The
            ' pending-charge record uses TrnDate.
            mTrnDate = gWorkingDateOfHO()
            ' Debit mode caps the posting at the withdrawable fund of DebitAcno. For example, with
            ' Amount 500 and fund 300, 200 goes to pending charges and the vouchers are built for
            ' 300. With a fund of 0 or less, all 500 goes to pending and the method returns True
            ' without building any voucher. This split runs in both validate-only and posting
            ' calls.
            If CrDr = TransactionNatureEnum.Debit Then
                objAc = New bAccountMaster
                objAc.GetRecord(DebitAcno, True)
                mRevAc = objAc.WithdrawableFund
                If mAmount > mRevAc Then
                    If mRevAc <= 0 Then
                        mPendingChg = mAmount
                        AddRecToPendingCharges(mPendingChg, 9041, mPlAcno)
                        Return True
                    Else
                        mPendingChg = mAmount - mRevAc
                        AddRecToPendingCharges(mPendingChg, 9041, mPlAcno)
                        mAmount = mRevAc
                    End If
                End If
            End If

            ' The loop runs at most twice. The first pass, with mIsWinTransaction False, only
            ' validates. When posting is wanted, the flag is set and the second pass builds a
            ' fresh bDailyTransactions object, skips validation and inserts. In validate-only mode
            ' the loop exits after the first pass.
            Do

                objTrn = New bDailyTransactions()
                With objTrn
                    .AcNo = mPlAcno
                    .CurrencyCode = gAcCurrency(DebitAcno)
                    .BranchCode = mvarBranchCode
                    .TrnDate = mTrnDate
                    .Amount = mAmount
                    ' The income leg is a transfer Credit in debit mode and a CashCredit
                    ' otherwise. TrnType is assigned again further down before any validation or
                    ' insert.
                    If CrDr = TransactionNatureEnum.Debit Then
                        .CrDr = TransactionNatureEnum.Credit
                        .TrnType = 3
                    Else
                        .CrDr = TransactionNatureEnum.CashCredit
                        .TrnType = 1
                    End If
                    .VoucherType = VoucherTypesEnum.TransferVoucher
                    .TrnType = 15
                    .VoucherTakenFrom = ModuleTypesEnum.Locker
                    .OperatorID = OperatorId
                    .EntryNode = EntryNode
                    .Supervisor = mvarSupervisor
                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Now()
                    .Particulars = Particulars
                    .ServiceTaxVoucherInfo = strServiceTaxInfo
                    .TrnProcessType = TransProcessEnum.BankTransfer
                    .TDBatchNumber = 0
                    .ScrollID = 0
                    ' Validation of the income leg runs only on the first pass. On the insert pass
                    ' the same values were already checked.
                    If mIsWinTransaction = False Then
                        If Not .IsValid Then
                            ErrorStr = .AcNo & " " & .ErrorStr
                            Return False
                        End If
                    End If

                    ' Insert pass: the income leg is saved first, and its date, TrnAuto, scroll id
                    ' and batch number are kept in the DailyTrn fields so the charge record points
                    ' at it.
                    If mIsWinTransaction = True Then
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        DailyTrnDate = .TrnDate
                        DailyTrnAuto = .TrnAuto
                        DailyTrnScollId = .ScrollID
                        DailyTrnTDBatchId = .TDBatchNumber
                    End If

                    ' The debit leg reuses the same object. Only the account, nature, cheque
                    ' details and service-tax info are changed, so the amount, date, branch and
                    ' currency stay the same as on the income leg.
                    If CrDr = TransactionNatureEnum.Debit Then

                        .AcNo = DebitAcno
                        .CrDr = TransactionNatureEnum.Debit
                        .Particulars = Particulars
                        ' The service-tax voucher info is cleared so that only the income leg
                        ' carries it.
                        .ServiceTaxVoucherInfo = ""
                        .ChequeNumber = ChequeNumber
                        .ChequeDate = ChequeDate
                        .ChequeAlpha = ChequeAlpha
                        If mIsWinTransaction = False Then
                            If Not .IsValid Then
                                ErrorStr = .AcNo & " " & .ErrorStr
                                Return False
                            Else
                                ' Both legs are valid here. Posting mode restarts the loop to
                                ' insert them; validate-only mode stops.
                                If Not blnValidateOnly Then
                                    mIsWinTransaction = True
                                    Continue Do
                                Else
                                    Exit Do
                                End If
                            End If
                        End If
                        If mIsWinTransaction = True Then
                            ' Second pass in debit mode: the debit leg is inserted right after the
                            ' income leg, then the loop ends.
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                            Exit Do
                        End If
                    Else
                        ' Non-debit mode has one leg. It ends after validation when only
                        ' validating, or after the insert pass. Otherwise the flag is set and the
                        ' loop repeats to insert.
                        If mIsWinTransaction = True OrElse blnValidateOnly Then
                            Exit Do
                        End If
                        mIsWinTransaction = True

                    End If


                End With
            Loop
            GenerateChargesVouchers = True
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "PassLockerCharges", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Records the unfunded part of a charge against DebitAcno, with the whole amount still pending
    ''' and nothing collected. It uses the charge code and income account passed in, plus the
    ''' operator, supervisor, node and branch of this record. Returns the result of the insert.
    ''' </summary>
    Private Function AddRecToPendingCharges(ByVal mPendingChg As Decimal, ByVal mChargesNo As Integer, ByVal mChargesPlAcNo As Double) As Boolean
        Try
            Dim mobjPendChrgs As New bPendingCharges

            With mobjPendChrgs
                .Acno = DebitAcno
                .ChargesDate = TrnDate
                .Amount = mPendingChg
                .PendingAmount = mPendingChg
                .ChargesNo = mChargesNo
                .OperatorID = OperatorId
                .Supervisor = Supervisor
                .EntryNode = EntryNode
                .PLAcNo = mChargesPlAcNo
                .BranchCode = BranchCode
                .CollectedAmount = 0
                Return .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToPendingCharges", g_modName)

        End Try

    End Function
End Class
