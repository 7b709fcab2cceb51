' Holds one outward RTGS or NEFT transfer as properties and copies it to and from a one-row
' DataTable (dtMain), which a dRTGSOutTransactions data object loads and saves. GetRecord,
' GetRecordForDisplay and GetBranchRefNo replace dtMain and call FillProperties.
' InsertUpdateRecord calls FillRecord, saves, then reads the row back. IsValid checks a transfer
' against the debit account, receiving bank and branch parameters, and fills display fields along
' the way. PassReturnReject reloads a row, reruns IsValid, and on passing posts a debit and a
' credit through bDailyTransactions before marking the row authorised. Rule failures give a False
' result with ErrorStr set, while exceptions are rethrown through LANVOVEXError.
Imports System.Configuration
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' One instance holds one transfer at a time. Each load replaces dtMain and overwrites the mvar
''' fields, but the display, error and warning fields keep their values between calls unless a
''' method resets them.
''' </summary>
Public Class bRTGSOutTransactions
    Inherits BusinessCommon
    ''' <summary>
    ''' Module label passed to LANVOVEXError together with the method name, so wrapped exceptions
    ''' show where they were raised.
    ''' </summary>
    Const gModuleName As String = "CBSProc.bRTGSOutTransactions"
    ''' <summary>
    ''' One-row table shared by every load, save and authorisation path. FillRecord and
    ''' FillProperties touch only Rows(0), so a table must be loaded or created before either runs,
    ''' or the row access throws.
    ''' </summary>
    Dim dtMain As DataTable
    ''' <summary>
    ''' IsValid fills DispRTGSAcno, DispRTGSAcName, DispDrAcName and DispRecBankName, and
    ''' GetRecordForDisplay fills DispDrAcName and DispRecBankName from the display query.
    ''' DispRTGSAcno is also the account that PassReturnReject credits, so it holds a usable value
    ''' only after IsValid has run on this instance.
    ''' </summary>
    Public DispRTGSAcno As Double
    Public DispRTGSAcName As String
    Public DispDrAcName As String
    Public DispRecBankName As String
    ''' <summary>
    ''' Set only by IsValid, from the debit account's currency, and used as the currency code of the
    ''' debit leg in PassReturnReject. It stays empty until IsValid gets past the RTGS account
    ''' check.
    ''' </summary>
    Private DispCurrencyCode As String
    ''' <summary>
    ''' Channel identifiers supplied by the caller. IsValid checks mChannel for 1003 to choose the
    ''' voucher source, and GenerateChargesVouchers copies both values to the voucher only when
    ''' mChannel is above zero.
    ''' </summary>
    Public mChannel As Short
    Public mSubChannel As Short
    ''' <summary>
    ''' Reason for the most recent False result from a validation or lookup method. Methods set it
    ''' before returning False but do not clear it on success.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' WarningMessage collects the daily-transaction warnings and WarningMessage2 collects the
    ''' holiday and time-limit notes, each entry ending in "|". Both are appended to and never reset
    ''' inside this class, so calling IsValid twice on one instance repeats the notes.
    ''' </summary>
    Public WarningMessage As String
    Public WarningMessage2 As String

    Private mvarBranchCode As Integer
    Private mvarBranchRefNo As Long
    ''' <summary>
    ''' Exposed through PrevRefNo and stored in the Prevrefno column. Unlike most numeric fields,
    ''' FillRecord writes it even when it is zero.
    ''' </summary>
    Private mvarPrevBranchRefNo As Long
    Private mvarTrnDate As Date
    Private mvarDrAcno As Double
    Private mvarType As Integer
    Private mvarRefAcNo As Double
    Private mvarRefAcName As String
    Private mvarChequeNo As Integer
    Private mvarChequeDate As Date
    Private mvarTransAmount As Decimal
    Private mvarParticulars1 As String
    Private mvarParticulars2 As String
    Private mvarParticulars3 As String
    Private mvarParticulars4 As String
    Private mvarRecBankCode As String
    Private mvarBenfAcno As String
    Private mvarChargeCode As String
    Private mvarBenfDetails1 As String
    Private mvarBenfDetails2 As String
    Private mvarBenfDetails3 As String
    Private mvarBenfDetails4 As String
    Private mvarBankRemarks1 As String
    Private mvarBankRemarks2 As String
    Private mvarBankRemarks3 As String
    Private mvarBankRemarks4 As String
    Private mvarBankRemarks5 As String
    Private mvarBankRemarks6 As String
    Private mvarStatus As Byte
    Private mvarAuthorised As Byte
    Private mvarEntryOpr As Integer
    Private mvarEntryNode As Integer
    Private mvarEntryTime As Date
    Private mvarAuthoOpr As Integer
    Private mvarAuthoNode As Integer
    Private mvarAuthoTime As Date
    Private mvarMessageCreated As Byte
    Private mvarMessageSent As Byte
    Private mvarMessageSentTime As Date
    Private mvarDailyScrollID As Long
    ''' <summary>
    ''' Held as Object because it stores whatever GetDateForDB returns for the ValueDate column.
    ''' StatusDate and RetDate work the same way.
    ''' </summary>
    Private mvarValueDate As Object
    Private mvarCurrencyCode As String
    Private mvarSenderDetails1 As String
    Private mvarSenderDetails2 As String
    Private mvarSenderDetails3 As String
    Private mvarSenderDetails4 As String
    Private mvarMessageType As Integer
    Private mvarBenfAcType As Integer
    Private mvarRelatedRef As String
    Private mvarRTGSMsgType As String
    Private mvarOrdAcType As Integer
    Private mvarStatusDate As Object
    Private mvarReturned As Integer
    Private mvarRetDate As Object
    Private mvarRetReason As String
    Private mvarApproved As Short
    Private mvarSMS_Email As String
    Private mvarMobile_Email As String
    Private mvarChargesNo As Short
    Private mvarChargesAmt As Decimal
    ''' <summary>
    ''' Set only from the UTRNO column or by GetUTRNo on insert. FillRecord never writes it, so an
    ''' update leaves the stored UTR unchanged whatever the UTRNO property holds.
    ''' </summary>
    Private mvarUTRNO As String
    Private mvarChequeAlpha As String
    Private mvarSenderToRecInfo1 As String
    Private mvarSenderToRecInfo2 As String
    Private mvarSenderToRecInfo3 As String
    Private mvarSenderToRecInfo4 As String
    Private mvarSenderToRecInfo5 As String
    Private mvarSenderToRecInfo6 As String
    Private mvarMessageSentOpr As Integer
    Private mvarActualUTRNo As String
    ''' <summary>
    ''' The property pairs below only read and write their mvar field. Null handling, trimming and
    ''' rule checks happen in FillRecord, FillProperties and IsValid.
    ''' </summary>
    Public Property Type() As Integer
        Get
            Type = mvarType
        End Get
        Set(value As Integer)
            mvarType = value
        End Set
    End Property
    Public Property RefAcNo() As Double
        Get
            RefAcNo = mvarRefAcNo
        End Get
        Set(value As Double)
            mvarRefAcNo = value
        End Set
    End Property
    Public Property RefAcName() As String
        Get
            RefAcName = mvarRefAcName
        End Get
        Set(value As String)
            mvarRefAcName = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property BranchRefNo() As Long
        Get
            BranchRefNo = mvarBranchRefNo
        End Get
        Set(value As Long)
            mvarBranchRefNo = value
        End Set
    End Property
    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(value As Date)
            mvarTrnDate = value
        End Set
    End Property
    Public Property DrAcno() As Double
        Get
            DrAcno = mvarDrAcno
        End Get
        Set(value As Double)
            mvarDrAcno = value
        End Set
    End Property
    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(value As Integer)
            mvarChequeNo = value
        End Set
    End Property
    Public Property ChequeDate() As Date
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(value As Date)
            mvarChequeDate = value
        End Set
    End Property
    Public Property TransAmount() As Decimal
        Get
            TransAmount = mvarTransAmount
        End Get
        Set(value As Decimal)
            mvarTransAmount = value
        End Set
    End Property
    Public Property Particulars1() As String
        Get
            Particulars1 = mvarParticulars1
        End Get
        Set(value As String)
            mvarParticulars1 = value
        End Set
    End Property
    Public Property Particulars2() As String
        Get
            Particulars2 = mvarParticulars2
        End Get
        Set(value As String)
            mvarParticulars2 = value
        End Set
    End Property
    Public Property Particulars3() As String
        Get
            Particulars3 = mvarParticulars3
        End Get
        Set(value As String)
            mvarParticulars3 = value
        End Set
    End Property
    Public Property Particulars4() As String
        Get
            Particulars4 = mvarParticulars4
        End Get
        Set(value As String)
            mvarParticulars4 = value
        End Set
    End Property
    Public Property RecBankCode() As String
        Get
            RecBankCode = mvarRecBankCode
        End Get
        Set(value As String)
            mvarRecBankCode = value
        End Set
    End Property
    Public Property BenfAcno() As String
        Get
            BenfAcno = mvarBenfAcno
        End Get
        Set(value As String)
            mvarBenfAcno = value
        End Set
    End Property
    Public Property ChargeCode() As String
        Get
            ChargeCode = mvarChargeCode
        End Get
        Set(value As String)
            mvarChargeCode = value
        End Set
    End Property
    Public Property BenfDetails1() As String
        Get
            BenfDetails1 = mvarBenfDetails1
        End Get
        Set(value As String)
            mvarBenfDetails1 = value
        End Set
    End Property
    Public Property BenfDetails2() As String
        Get
            BenfDetails2 = mvarBenfDetails2
        End Get
        Set(value As String)
            mvarBenfDetails2 = value
        End Set
    End Property
    Public Property BenfDetails3() As String
        Get
            BenfDetails3 = mvarBenfDetails3
        End Get
        Set(value As String)
            mvarBenfDetails3 = value
        End Set
    End Property
    Public Property BenfDetails4() As String
        Get
            BenfDetails4 = mvarBenfDetails4
        End Get
        Set(value As String)
            mvarBenfDetails4 = value
        End Set
    End Property
    Public Property BankRemarks1() As String
        Get
            BankRemarks1 = mvarBankRemarks1
        End Get
        Set(value As String)
            mvarBankRemarks1 = value
        End Set
    End Property
    Public Property BankRemarks2() As String
        Get
            BankRemarks2 = mvarBankRemarks2
        End Get
        Set(value As String)
            mvarBankRemarks2 = value
        End Set
    End Property
    Public Property BankRemarks3() As String
        Get
            BankRemarks3 = mvarBankRemarks3
        End Get
        Set(value As String)
            mvarBankRemarks3 = value
        End Set
    End Property
    Public Property BankRemarks4() As String
        Get
            BankRemarks4 = mvarBankRemarks4
        End Get
        Set(value As String)
            mvarBankRemarks4 = value
        End Set
    End Property
    Public Property BankRemarks5() As String
        Get
            BankRemarks5 = mvarBankRemarks5
        End Get
        Set(value As String)
            mvarBankRemarks5 = value
        End Set
    End Property
    Public Property BankRemarks6() As String
        Get
            BankRemarks6 = mvarBankRemarks6
        End Get
        Set(value As String)
            mvarBankRemarks6 = value
        End Set
    End Property
    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(value As Byte)
            mvarStatus = value
        End Set
    End Property
    Public Property Authorised() As Byte
        Get
            Authorised = mvarAuthorised
        End Get
        Set(value As Byte)
            mvarAuthorised = value
        End Set
    End Property
    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(value As Integer)
            mvarEntryOpr = value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(value As Integer)
            mvarEntryNode = value
        End Set
    End Property
    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(value As Date)
            mvarEntryTime = value
        End Set
    End Property
    Public Property AuthoOpr() As Integer
        Get
            AuthoOpr = mvarAuthoOpr
        End Get
        Set(value As Integer)
            mvarAuthoOpr = value
        End Set
    End Property
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(value As Integer)
            mvarAuthoNode = value
        End Set
    End Property
    Public Property AuthoTime() As Date
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(value As Date)
            mvarAuthoTime = value
        End Set
    End Property
    Public Property MessageCreated() As Byte
        Get
            MessageCreated = mvarMessageCreated
        End Get
        Set(value As Byte)
            mvarMessageCreated = value
        End Set
    End Property
    Public Property MessageSent() As Byte
        Get
            MessageSent = mvarMessageSent
        End Get
        Set(value As Byte)
            mvarMessageSent = value
        End Set
    End Property
    Public Property MessageSentTime() As Date
        Get
            MessageSentTime = mvarMessageSentTime
        End Get
        Set(value As Date)
            mvarMessageSentTime = value
        End Set
    End Property
    Public Property DailyScrollID() As Long
        Get
            DailyScrollID = mvarDailyScrollID
        End Get
        Set(value As Long)
            mvarDailyScrollID = value
        End Set
    End Property
    Public Property ValueDate() As Object
        Get
            ValueDate = mvarValueDate
        End Get
        Set(value As Object)
            mvarValueDate = value
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(value As String)
            mvarCurrencyCode = value
        End Set
    End Property
    Public Property SenderDetails1() As String
        Get
            SenderDetails1 = mvarSenderDetails1
        End Get
        Set(value As String)
            mvarSenderDetails1 = value
        End Set
    End Property
    Public Property SenderDetails2() As String
        Get
            SenderDetails2 = mvarSenderDetails2
        End Get
        Set(value As String)
            mvarSenderDetails2 = value
        End Set
    End Property
    Public Property SenderDetails3() As String
        Get
            SenderDetails3 = mvarSenderDetails3
        End Get
        Set(value As String)
            mvarSenderDetails3 = value
        End Set
    End Property
    Public Property SenderDetails4() As String
        Get
            SenderDetails4 = mvarSenderDetails4
        End Get
        Set(value As String)
            mvarSenderDetails4 = value
        End Set
    End Property
    Public Property MessageType() As Integer
        Get
            MessageType = mvarMessageType
        End Get
        Set(value As Integer)
            mvarMessageType = value
        End Set
    End Property
    Public Property BenfAcType() As Integer
        Get
            BenfAcType = mvarBenfAcType
        End Get
        Set(value As Integer)
            mvarBenfAcType = value
        End Set
    End Property
    Public Property RelatedRef() As String
        Get
            RelatedRef = mvarRelatedRef
        End Get
        Set(value As String)
            mvarRelatedRef = value
        End Set
    End Property
    Public Property RTGSMsgType() As String
        Get
            RTGSMsgType = mvarRTGSMsgType
        End Get
        Set(value As String)
            mvarRTGSMsgType = value
        End Set
    End Property
    Public Property OrdAcType() As Integer
        Get
            OrdAcType = mvarOrdAcType
        End Get
        Set(value As Integer)
            mvarOrdAcType = value
        End Set
    End Property
    Public Property StatusDate() As Object
        Get
            StatusDate = mvarStatusDate
        End Get
        Set(value As Object)
            mvarStatusDate = value
        End Set
    End Property
    Public Property Returned() As Integer
        Get
            Returned = mvarReturned
        End Get
        Set(value As Integer)
            mvarReturned = value
        End Set
    End Property
    Public Property RetDate() As Object
        Get
            RetDate = mvarRetDate
        End Get
        Set(value As Object)
            mvarRetDate = value
        End Set
    End Property
    Public Property RetReason() As String
        Get
            RetReason = mvarRetReason
        End Get
        Set(value As String)
            mvarRetReason = value
        End Set
    End Property
    Public Property Approved() As Short
        Get
            Approved = mvarApproved
        End Get
        Set(value As Short)
            mvarApproved = value
        End Set
    End Property
    ''' <summary>
    ''' Named differently from its backing field mvarPrevBranchRefNo and from the Prevrefno column
    ''' it maps to.
    ''' </summary>
    Public Property PrevRefNo() As Long
        Get
            PrevRefNo = mvarPrevBranchRefNo
        End Get
        Set(value As Long)
            mvarPrevBranchRefNo = value
        End Set
    End Property
    Public Property SMS_Email() As String
        Get
            SMS_Email = mvarSMS_Email
        End Get
        Set(value As String)
            mvarSMS_Email = value
        End Set
    End Property
    Public Property Mobile_Email() As String
        Get
            Mobile_Email = mvarMobile_Email
        End Get
        Set(value As String)
            mvarMobile_Email = value
        End Set
    End Property
    Public Property ChargesNo() As Short
        Get
            ChargesNo = mvarChargesNo
        End Get
        Set(value As Short)
            mvarChargesNo = value
        End Set
    End Property
    Public Property ChargesAmt() As Decimal
        Get
            ChargesAmt = mvarChargesAmt
        End Get
        Set(value As Decimal)
            mvarChargesAmt = value
        End Set
    End Property
    ''' <summary>
    ''' A value set here is replaced by a newly generated number when InsertUpdateRecord runs in
    ''' Insert mode.
    ''' </summary>
    Public Property UTRNO() As String
        Get
            UTRNO = mvarUTRNO
        End Get
        Set(value As String)
            mvarUTRNO = value
        End Set
    End Property
    Public Property ChequeAlpha() As String
        Get
            ChequeAlpha = mvarChequeAlpha
        End Get
        Set(value As String)
            mvarChequeAlpha = value
        End Set
    End Property
    Public Property SenderToRecInfo1() As String
        Get
            SenderToRecInfo1 = mvarSenderToRecInfo1
        End Get
        Set(value As String)
            mvarSenderToRecInfo1 = value
        End Set
    End Property
    Public Property SenderToRecInfo2() As String
        Get
            SenderToRecInfo2 = mvarSenderToRecInfo2
        End Get
        Set(value As String)
            mvarSenderToRecInfo2 = value
        End Set
    End Property
    Public Property SenderToRecInfo3() As String
        Get
            SenderToRecInfo3 = mvarSenderToRecInfo3
        End Get
        Set(value As String)
            mvarSenderToRecInfo3 = value
        End Set
    End Property
    Public Property SenderToRecInfo4() As String
        Get
            SenderToRecInfo4 = mvarSenderToRecInfo4
        End Get
        Set(value As String)
            mvarSenderToRecInfo4 = value
        End Set
    End Property
    Public Property SenderToRecInfo5() As String
        Get
            SenderToRecInfo5 = mvarSenderToRecInfo5
        End Get
        Set(value As String)
            mvarSenderToRecInfo5 = value
        End Set
    End Property
    Public Property SenderToRecInfo6() As String
        Get
            SenderToRecInfo6 = mvarSenderToRecInfo6
        End Get
        Set(value As String)
            mvarSenderToRecInfo6 = value
        End Set
    End Property
    Public Property MessageSentOpr() As Integer
        Get
            MessageSentOpr = mvarMessageSentOpr
        End Get
        Set(value As Integer)
            mvarMessageSentOpr = value
        End Set
    End Property
    Public Property ActualUTRNo() As String
        Get
            ActualUTRNo = mvarActualUTRNo
        End Get
        Set(value As String)
            mvarActualUTRNo = value
        End Set
    End Property
    ''' <summary>
    ''' Copies every mvar field into Rows(0) of dtMain before a save, turning empty values into
    ''' DBNull so optional columns stay null. Strings tested with IsNothing and Trim are stored
    ''' trimmed, or as DBNull when blank: a BenfAcno of "  " becomes DBNull and " 123 " becomes
    ''' "123". Optional integers store DBNull for zero. Mandatory values such as Type, amounts and
    ''' account numbers are written as they are.
    ''' </summary>
    Private Function FillRecord() As Boolean
        Try
            With dtMain
                .Rows(0)("Type") = mvarType
                .Rows(0)("RefAcNo") = mvarRefAcNo
                .Rows(0)("BranchCode") = mvarBranchCode
                .Rows(0)("BranchRefNo") = mvarBranchRefNo
                .Rows(0)("TrnDate") = mvarTrnDate
                .Rows(0)("DrAcno") = mvarDrAcno
                .Rows(0)("ChequeNo") = mvarChequeNo
                ' ChequeDate, ValueDate, StatusDate and RetDate go through GetDateForDB here.
                ' FillProperties uses the same helper when reading back ValueDate, StatusDate and
                ' RetDate, but reads ChequeDate directly.
                .Rows(0)("ChequeDate") = GetDateForDB(mvarChequeDate)
                .Rows(0)("TransAmount") = mvarTransAmount
                .Rows(0)("Particulars1") = IIf(Not IsNothing(mvarParticulars1) AndAlso mvarParticulars1.Trim <> String.Empty, mvarParticulars1.Trim, DBNull.Value)
                .Rows(0)("Particulars2") = IIf(Not IsNothing(mvarParticulars2) AndAlso mvarParticulars2.Trim <> String.Empty, mvarParticulars2.Trim, DBNull.Value)
                .Rows(0)("Particulars3") = IIf(Not IsNothing(mvarParticulars3) AndAlso mvarParticulars3.Trim <> String.Empty, mvarParticulars3.Trim, DBNull.Value)
                .Rows(0)("Particulars4") = IIf(Not IsNothing(mvarParticulars4) AndAlso mvarParticulars4.Trim <> String.Empty, mvarParticulars4.Trim, DBNull.Value)
                .Rows(0)("RecBankCode") = IIf(Not IsNothing(mvarRecBankCode) AndAlso mvarRecBankCode.Trim <> String.Empty, mvarRecBankCode.Trim, DBNull.Value)
                .Rows(0)("BenfAcno") = IIf(Not IsNothing(mvarBenfAcno) AndAlso mvarBenfAcno.Trim <> String.Empty, mvarBenfAcno.Trim, DBNull.Value)
                ' String.Concat with an empty string turns Nothing into "", so a null ChargeCode
                ' is stored as DBNull without a separate Nothing check.
                .Rows(0)("ChargeCode") = IIf(String.Concat(mvarChargeCode, "").ToString.Trim = String.Empty, DBNull.Value, String.Concat(mvarChargeCode, "").ToString.Trim)
                .Rows(0)("BenfDetails1") = IIf(Not IsNothing(mvarBenfDetails1) AndAlso mvarBenfDetails1.Trim <> String.Empty, mvarBenfDetails1.Trim, DBNull.Value)
                .Rows(0)("BenfDetails2") = IIf(Not IsNothing(mvarBenfDetails2) AndAlso mvarBenfDetails2.Trim <> String.Empty, mvarBenfDetails2.Trim, DBNull.Value)
                .Rows(0)("BenfDetails3") = IIf(Not IsNothing(mvarBenfDetails3) AndAlso mvarBenfDetails3.Trim <> String.Empty, mvarBenfDetails3.Trim, DBNull.Value)
                .Rows(0)("BenfDetails4") = IIf(Not IsNothing(mvarBenfDetails4) AndAlso mvarBenfDetails4.Trim <> String.Empty, mvarBenfDetails4.Trim, DBNull.Value)
                ' These lines read the public properties rather than the fields. The properties
                ' return the same fields, so the stored result is the same.
                .Rows(0)("BankRemarks1") = IIf(Not IsNothing(BankRemarks1) AndAlso BankRemarks1.Trim <> String.Empty, BankRemarks1.Trim, DBNull.Value)
                .Rows(0)("BankRemarks2") = IIf(Not IsNothing(BankRemarks2) AndAlso BankRemarks2.Trim <> String.Empty, BankRemarks2.Trim, DBNull.Value)
                .Rows(0)("BankRemarks3") = IIf(Not IsNothing(BankRemarks3) AndAlso BankRemarks3.Trim <> String.Empty, BankRemarks3.Trim, DBNull.Value)
                .Rows(0)("BankRemarks4") = IIf(Not IsNothing(BankRemarks4) AndAlso BankRemarks4.Trim <> String.Empty, BankRemarks4.Trim, DBNull.Value)
                .Rows(0)("BankRemarks5") = IIf(Not IsNothing(BankRemarks5) AndAlso BankRemarks5.Trim <> String.Empty, BankRemarks5.Trim, DBNull.Value)
                .Rows(0)("BankRemarks6") = IIf(Not IsNothing(BankRemarks6) AndAlso BankRemarks6.Trim <> String.Empty, BankRemarks6.Trim, DBNull.Value)
                .Rows(0)("Status") = mvarStatus
                .Rows(0)("Authorised") = mvarAuthorised
                ' Zero counts as unset, so an operator or node of 0 is stored as DBNull.
                ' FillProperties maps DBNull back to 0, so the round trip keeps 0.
                .Rows(0)("EntryOpr") = IIf(mvarEntryOpr = 0, DBNull.Value, mvarEntryOpr)
                .Rows(0)("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
                ' A Date equal to Nothing is the default Date value, and it is stored as DBNull.
                ' FillProperties turns DBNull back into that default.
                .Rows(0)("EntryTime") = IIf(IsNothing(mvarEntryTime) Or mvarEntryTime = Nothing, DBNull.Value, mvarEntryTime)
                .Rows(0)("AuthoOpr") = IIf(mvarAuthoOpr = 0, DBNull.Value, mvarAuthoOpr)
                .Rows(0)("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
                .Rows(0)("AuthoTime") = IIf(IsNothing(mvarAuthoTime) Or mvarAuthoTime = Nothing, DBNull.Value, mvarAuthoTime)
                .Rows(0)("MessageCreated") = mvarMessageCreated
                .Rows(0)("MessageSent") = mvarMessageSent
                .Rows(0)("MessageSentTime") = IIf(IsNothing(mvarMessageSentTime) Or mvarMessageSentTime = Nothing, DBNull.Value, mvarMessageSentTime)
                .Rows(0)("DailyScrollID") = IIf(mvarDailyScrollID = 0, DBNull.Value, mvarDailyScrollID)
                .Rows(0)("ValueDate") = GetDateForDB(mvarValueDate)
                .Rows(0)("CurrencyCode") = IIf(Not IsNothing(mvarCurrencyCode) AndAlso mvarCurrencyCode.Trim <> String.Empty, mvarCurrencyCode.Trim, DBNull.Value)
                .Rows(0)("SenderDetails1") = IIf(Not IsNothing(SenderDetails1) AndAlso SenderDetails1.Trim <> String.Empty, SenderDetails1.Trim, DBNull.Value)
                .Rows(0)("SenderDetails2") = IIf(Not IsNothing(SenderDetails2) AndAlso SenderDetails2.Trim <> String.Empty, SenderDetails2.Trim, DBNull.Value)
                .Rows(0)("SenderDetails3") = IIf(Not IsNothing(SenderDetails3) AndAlso SenderDetails3.Trim <> String.Empty, SenderDetails3.Trim, DBNull.Value)
                .Rows(0)("SenderDetails4") = IIf(Not IsNothing(SenderDetails4) AndAlso SenderDetails4.Trim <> String.Empty, SenderDetails4.Trim, DBNull.Value)
                .Rows(0)("MessageType") = IIf(mvarMessageType = 0, DBNull.Value, mvarMessageType)
                .Rows(0)("BenfAcType") = IIf(mvarBenfAcType = 0, DBNull.Value, mvarBenfAcType)
                .Rows(0)("RelatedRef") = IIf(Not IsNothing(RelatedRef) AndAlso RelatedRef.Trim <> String.Empty, RelatedRef.Trim, DBNull.Value)
                .Rows(0)("RTGSMsgType") = IIf(Not IsNothing(RTGSMsgType) AndAlso RTGSMsgType.Trim <> String.Empty, RTGSMsgType.Trim, DBNull.Value)
                .Rows(0)("OrdAcType") = IIf(mvarOrdAcType = 0, DBNull.Value, mvarOrdAcType)
                .Rows(0)("StatusDate") = GetDateForDB(mvarStatusDate)
                .Rows(0)("Returned") = IIf(mvarReturned = 0, DBNull.Value, mvarReturned)
                .Rows(0)("RetDate") = GetDateForDB(mvarRetDate)
                ' The emptiness test trims the value, but a non-blank RetReason is stored
                ' untrimmed, unlike most other string columns here.
                .Rows(0)("RetReason") = IIf(String.Concat(mvarRetReason, "").ToString.Trim = String.Empty, DBNull.Value, mvarRetReason)
                .Rows(0)("Approved") = IIf(mvarApproved = 0, DBNull.Value, mvarApproved)
                ' PrevRefNo is written as it is, so 0 is stored rather than DBNull.
                .Rows(0)("Prevrefno") = PrevRefNo
                .Rows(0)("ChargesNo") = IIf(mvarChargesNo = 0, DBNull.Value, mvarChargesNo)
                .Rows(0)("ChargesAmt") = IIf(mvarChargesAmt = 0, DBNull.Value, mvarChargesAmt)

                ' SMS_Email and Mobile_Email are written only when the table has those columns, so
                ' tables without them still save. FillProperties makes the same check when
                ' reading.
                If .Columns.Contains("SMS_Email") Then
                    .Rows(0)("SMS_Email") = SMS_Email
                End If
                If .Columns.Contains("Mobile_Email") Then
                    .Rows(0)("Mobile_Email") = Mobile_Email
                End If
                ' In Visual Basic, comparing a String with "" is also True for Nothing, so both
                ' Nothing and "" store DBNull. These values are not trimmed, so "  " is saved as
                ' it is.
                .Rows(0)("ChequeAlpha") = IIf(mvarChequeAlpha = "", DBNull.Value, mvarChequeAlpha)
                .Rows(0)("SenderToRecInfo1") = IIf(mvarSenderToRecInfo1 = "", DBNull.Value, mvarSenderToRecInfo1)
                .Rows(0)("SenderToRecInfo2") = IIf(mvarSenderToRecInfo2 = "", DBNull.Value, mvarSenderToRecInfo2)
                .Rows(0)("SenderToRecInfo3") = IIf(mvarSenderToRecInfo3 = "", DBNull.Value, mvarSenderToRecInfo3)
                .Rows(0)("SenderToRecInfo4") = IIf(mvarSenderToRecInfo4 = "", DBNull.Value, mvarSenderToRecInfo4)
                .Rows(0)("SenderToRecInfo5") = IIf(mvarSenderToRecInfo5 = "", DBNull.Value, mvarSenderToRecInfo5)
                .Rows(0)("SenderToRecInfo6") = IIf(mvarSenderToRecInfo6 = "", DBNull.Value, mvarSenderToRecInfo6)
                .Rows(0)("MessageSentOpr") = IIf(mvarMessageSentOpr = 0, DBNull.Value, mvarMessageSentOpr)
                .Rows(0)("ActualUTRNo") = IIf(mvarActualUTRNo = "", DBNull.Value, mvarActualUTRNo)
            End With
            FillRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reads Rows(0) of dtMain back into the mvar fields after a load or a save. DBNull becomes ""
    ''' for strings, 0 for numbers and the default Date for dates. Type, RefAcNo, BranchCode,
    ''' BranchRefNo, TrnDate, DrAcno and TransAmount are read without a DBNull check, so a null in
    ''' any of them throws and is rethrown. The row must contain every column named here except
    ''' SMS_Email and Mobile_Email.
    ''' </summary>
    Private Function FillProperties() As Boolean
        Try
            With dtMain
                mvarType = .Rows(0)("Type")
                ' UTRNO is read here even though FillRecord never writes it. This keeps mvarUTRNO
                ' in step with the stored value after every load and save.
                mvarUTRNO = IIf(IsDBNull(.Rows(0)("UTRNO")), "", .Rows(0)("UTRNO"))
                mvarRefAcNo = .Rows(0)("RefAcNo")
                mvarBranchCode = .Rows(0)("BranchCode")
                mvarBranchRefNo = .Rows(0)("BranchRefNo")
                mvarTrnDate = .Rows(0)("TrnDate")
                mvarDrAcno = .Rows(0)("DrAcno")
                mvarChequeNo = IIf(IsDBNull(.Rows(0)("ChequeNo")), 0, .Rows(0)("ChequeNo"))
                mvarChequeDate = IIf(IsDBNull(.Rows(0)("ChequeDate")), Nothing, .Rows(0)("ChequeDate"))
                mvarTransAmount = .Rows(0)("TransAmount")
                mvarParticulars1 = IIf(IsDBNull(.Rows(0)("Particulars1")), "", .Rows(0)("Particulars1"))
                mvarParticulars2 = IIf(IsDBNull(.Rows(0)("Particulars2")), "", .Rows(0)("Particulars2"))
                mvarParticulars3 = IIf(IsDBNull(.Rows(0)("Particulars3")), "", .Rows(0)("Particulars3"))
                mvarParticulars4 = IIf(IsDBNull(.Rows(0)("Particulars4")), "", .Rows(0)("Particulars4"))
                mvarRecBankCode = IIf(IsDBNull(.Rows(0)("RecBankCode")), "", .Rows(0)("RecBankCode"))
                mvarBenfAcno = IIf(IsDBNull(.Rows(0)("BenfAcno")), "", .Rows(0)("BenfAcno"))
                mvarChargeCode = IIf(IsDBNull(.Rows(0)("ChargeCode")), "", .Rows(0)("ChargeCode"))
                mvarBenfDetails1 = IIf(IsDBNull(.Rows(0)("BenfDetails1")), "", .Rows(0)("BenfDetails1"))
                mvarBenfDetails2 = IIf(IsDBNull(.Rows(0)("BenfDetails2")), "", .Rows(0)("BenfDetails2"))
                mvarBenfDetails3 = IIf(IsDBNull(.Rows(0)("BenfDetails3")), "", .Rows(0)("BenfDetails3"))
                mvarBenfDetails4 = IIf(IsDBNull(.Rows(0)("BenfDetails4")), "", .Rows(0)("BenfDetails4"))
                mvarBankRemarks1 = IIf(IsDBNull(.Rows(0)("BankRemarks1")), "", .Rows(0)("BankRemarks1"))
                mvarBankRemarks2 = IIf(IsDBNull(.Rows(0)("BankRemarks2")), "", .Rows(0)("BankRemarks2"))
                mvarBankRemarks3 = IIf(IsDBNull(.Rows(0)("BankRemarks3")), "", .Rows(0)("BankRemarks3"))
                mvarBankRemarks4 = IIf(IsDBNull(.Rows(0)("BankRemarks4")), "", .Rows(0)("BankRemarks4"))
                mvarBankRemarks5 = IIf(IsDBNull(.Rows(0)("BankRemarks5")), "", .Rows(0)("BankRemarks5"))
                mvarBankRemarks6 = IIf(IsDBNull(.Rows(0)("BankRemarks6")), "", .Rows(0)("BankRemarks6"))
                mvarStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                mvarAuthorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                mvarEntryOpr = IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr"))
                mvarEntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                mvarEntryTime = IIf(IsDBNull(.Rows(0)("EntryTime")), Nothing, .Rows(0)("EntryTime"))
                mvarAuthoOpr = IIf(IsDBNull(.Rows(0)("AuthoOpr")), 0, .Rows(0)("AuthoOpr"))
                mvarAuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                mvarAuthoTime = IIf(IsDBNull(.Rows(0)("AuthoTime")), Nothing, .Rows(0)("AuthoTime"))
                mvarMessageCreated = IIf(IsDBNull(.Rows(0)("MessageCreated")), 0, .Rows(0)("MessageCreated"))
                mvarMessageSent = IIf(IsDBNull(.Rows(0)("MessageSent")), 0, .Rows(0)("MessageSent"))
                mvarMessageSentTime = IIf(IsDBNull(.Rows(0)("MessageSentTime")), Nothing, .Rows(0)("MessageSentTime"))
                mvarDailyScrollID = IIf(IsDBNull(.Rows(0)("DailyScrollID")), 0, .Rows(0)("DailyScrollID"))
                mvarValueDate = GetDateForDB(.Rows(0)("ValueDate"))
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                mvarSenderDetails1 = IIf(IsDBNull(.Rows(0)("SenderDetails1")), "", .Rows(0)("SenderDetails1"))
                mvarSenderDetails2 = IIf(IsDBNull(.Rows(0)("SenderDetails2")), "", .Rows(0)("SenderDetails2"))
                mvarSenderDetails3 = IIf(IsDBNull(.Rows(0)("SenderDetails3")), "", .Rows(0)("SenderDetails3"))
                mvarSenderDetails4 = IIf(IsDBNull(.Rows(0)("SenderDetails4")), "", .Rows(0)("SenderDetails4"))
                mvarMessageType = IIf(IsDBNull(.Rows(0)("MessageType")), 0, .Rows(0)("MessageType"))
                mvarBenfAcType = IIf(IsDBNull(.Rows(0)("BenfAcType")), 0, .Rows(0)("BenfAcType"))
                mvarRelatedRef = IIf(IsDBNull(.Rows(0)("RelatedRef")), "", .Rows(0)("RelatedRef"))
                mvarRTGSMsgType = IIf(IsDBNull(.Rows(0)("RTGSMsgType")), "", .Rows(0)("RTGSMsgType"))
                mvarOrdAcType = IIf(IsDBNull(.Rows(0)("OrdAcType")), 0, .Rows(0)("OrdAcType"))
                mvarStatusDate = GetDateForDB(.Rows(0)("StatusDate"))
                mvarReturned = IIf(IsDBNull(.Rows(0)("Returned")), 0, .Rows(0)("Returned"))
                mvarRetDate = GetDateForDB(.Rows(0)("RetDate"))
                mvarRetReason = IIf(IsDBNull(.Rows(0)("RetReason")), "", .Rows(0)("RetReason"))
                mvarApproved = IIf(IsDBNull(.Rows(0)("Approved")), 0, .Rows(0)("Approved"))
                mvarPrevBranchRefNo = IIf(IsDBNull(.Rows(0)("Prevrefno")), 0, .Rows(0)("Prevrefno"))
                mvarChargesNo = IIf(IsDBNull(.Rows(0)("ChargesNo")), 0, .Rows(0)("ChargesNo"))
                mvarChargesAmt = IIf(IsDBNull(.Rows(0)("ChargesAmt")), 0, .Rows(0)("ChargesAmt"))

                ' When either column is absent, the field keeps the value it had before this call
                ' instead of being cleared.
                If .Columns.Contains("SMS_Email") Then
                    mvarSMS_Email = IIf(IsDBNull(.Rows(0)("SMS_Email")), "", .Rows(0)("SMS_Email"))
                End If
                If .Columns.Contains("Mobile_Email") Then
                    mvarMobile_Email = IIf(IsDBNull(.Rows(0)("Mobile_Email")), "", .Rows(0)("Mobile_Email"))
                End If
                mvarChequeAlpha = IIf(IsDBNull(.Rows(0)("ChequeAlpha")), "", .Rows(0)("ChequeAlpha"))
                mvarSenderToRecInfo1 = IIf(IsDBNull(.Rows(0)("SenderToRecInfo1")), "", .Rows(0)("SenderToRecInfo1"))
                mvarSenderToRecInfo2 = IIf(IsDBNull(.Rows(0)("SenderToRecInfo2")), "", .Rows(0)("SenderToRecInfo2"))
                mvarSenderToRecInfo3 = IIf(IsDBNull(.Rows(0)("SenderToRecInfo3")), "", .Rows(0)("SenderToRecInfo3"))
                mvarSenderToRecInfo4 = IIf(IsDBNull(.Rows(0)("SenderToRecInfo4")), "", .Rows(0)("SenderToRecInfo4"))
                mvarSenderToRecInfo5 = IIf(IsDBNull(.Rows(0)("SenderToRecInfo5")), "", .Rows(0)("SenderToRecInfo5"))
                mvarSenderToRecInfo6 = IIf(IsDBNull(.Rows(0)("SenderToRecInfo6")), "", .Rows(0)("SenderToRecInfo6"))
                mvarMessageSentOpr = IIf(IsDBNull(.Rows(0)("MessageSentOpr")), 0, .Rows(0)("MessageSentOpr"))
                mvarActualUTRNo = IIf(IsDBNull(.Rows(0)("ActualUTRNo")), "", .Rows(0)("ActualUTRNo"))
            End With
            FillProperties = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Loads one transfer by branch and reference number into dtMain. Returns False with ErrorStr
    ''' set when no row comes back; data errors are rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBranchRefNo As Long) As Boolean
        Dim objData As dRTGSOutTransactions
        Try
            objData = New dRTGSOutTransactions
            dtMain = objData.GetRecord(pBranchCode, pBranchRefNo)
            If dtMain Is Nothing OrElse dtMain.Rows.Count = 0 Then
                ErrorStr = "Record Not Found"
                GetRecord = False
                Exit Function
            End If
            ' FillProperties runs only once a row exists, so the fields keep their previous values
            ' when the record is missing.
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the same transfer as GetRecord, but through the display query, whose row must also
    ''' carry DrAcName, BankName and RefAcName. Those extra columns feed the display fields and
    ''' RefAcName, which FillProperties does not touch.
    ''' </summary>
    Public Function GetRecordForDisplay(ByVal pBranchCode As Integer, ByVal pBranchRefNo As Long) As Boolean
        Dim objData As dRTGSOutTransactions
        Try
            objData = New dRTGSOutTransactions
            dtMain = objData.GetRecordForDisplay(pBranchCode, pBranchRefNo)
            If dtMain Is Nothing OrElse dtMain.Rows.Count = 0 Then
                ErrorStr = "Record Not Found"
                GetRecordForDisplay = False
                Exit Function
            End If
            FillProperties()
            ' DrAcName is read without a DBNull check, so a null name throws. BankName and
            ' RefAcName fall back to "".
            DispDrAcName = dtMain.Rows(0)("DrAcName")
            DispRecBankName = IIf(IsDBNull(dtMain.Rows(0)("BankName")), "", dtMain.Rows(0)("BankName"))
            RefAcName = IIf(IsDBNull(dtMain.Rows(0)("RefAcName")), "", dtMain.Rows(0)("RefAcName"))
            GetRecordForDisplay = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDisplay", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current fields. In Insert mode, a fresh table comes from the data layer, a new row
    ''' is added, and a UTR number is generated and placed in the row before FillRecord fills the
    ''' rest. In any other mode it writes over the dtMain row from the last load, so a load must
    ''' come first. After a successful save, FillProperties rereads the row, so a Particulars1 of "
    ''' x " reads back as "x".
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal pUpdateMode As DataUpdateEnum) As Boolean
        Dim myRow As DataRow
        Dim objData As dRTGSOutTransactions
        Try
            objData = New dRTGSOutTransactions
            If pUpdateMode = DataUpdateEnum.Insert Then
                dtMain = objData.GetDataTableForInsert()
                myRow = dtMain.NewRow
                dtMain.Rows.Add(myRow)
                mvarUTRNO = GetUTRNo()
                myRow("UTRNO") = mvarUTRNO
            End If
            FillRecord()
            ' When the data layer reports failure, the function returns its default False without
            ' setting ErrorStr.
            If objData.InsertUpdateRecord(dtMain) Then
                FillProperties()
                InsertUpdateRecord = True
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the transfer reference from a bank short name, the letter H, the last two digits of
    ''' TrnDate's year, the three-digit day of the year and a six-digit running number. TrnDate must
    ''' be set before calling. Each call draws a new number from the NEFTUTRNO counter.
    ''' </summary>
    Public Function GetUTRNo() As String
        Dim objData As New dRunningNumbers, bankName As String = ""
        GetUTRNo = ""
        Try
            If Not (System.Configuration.ConfigurationManager.AppSettings("BankShortName") Is Nothing) Then
                bankName = System.Configuration.ConfigurationManager.AppSettings("BankShortName")
            End If
            ' A missing setting and an empty setting both fall back to the default short name.
            If bankName = "" Then bankName = "XYZB"
            ' With no setting, a year ending in 24, day 36 and running number 125, the parts are
            ' XYZB + H + 24 + 036 + 000125, giving "XYZBH24036000125". PadLeft only pads, so a
            ' running number above 999999 makes the string longer instead of being cut.
            GetUTRNo = bankName + "H" & Right(mvarTrnDate.Year.ToString(), 2) & mvarTrnDate.DayOfYear.ToString.PadLeft(3, "0") & objData.NextNumber(RunningNumbersEnum.NEFTUTRNO).ToString.PadLeft(6, "0")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Runs the checks a transfer must pass, in this order: the debit account exists and is valid,
    ''' the charges do not exceed the amount, an RTGS account exists for the account's currency, the
    ''' receiving bank exists and allows the message type, and the branch parameters allow the
    ''' transfer on this date and at this time. Unless pFromAuthorisation is True, the debit leg
    ''' must also pass bDailyTransactions validation. The first failure sets ErrorStr and returns
    ''' False.
    ''' </summary>
    Public Function IsValid(ByVal pFromAuthorisation As Boolean) As Boolean
        Dim objTran As bDailyTransactions, dt As DataTable, rtgsRefAcno As Double, em As String = "", ETitle As String = ""
        Dim objRext As dRTGSBankMaster, rtgsAcName As String = ""
        Dim objRtgsW As DataTable
        Dim objRTGSOut As dRTGSOutTransactions
        Dim objA As bAccounts = Nothing
        Try
            Dim RTGSCutOffTime As Double, NEFTCutOffTime As Double
            objA = New bAccounts
            If objA.GetOnlyAccountsRecord(mvarDrAcno) = True Then
                If objA.IsValidAccount() = False Then
                    ErrorStr = objA.ErrorStr
                    IsValid = False
                    Exit Function
                End If
            Else
                ErrorStr = "Account Number Not Found"
                IsValid = False
                Exit Function
            End If
            ' Charges equal to the amount pass. Charges of 600 on a transfer of 500 fail with
            ' message Trn0662.
            If mvarChargesAmt > mvarTransAmount Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0662")
                IsValid = False
                Exit Function
            End If
            DispDrAcName = objA.Name.Trim
            objRTGSOut = New dRTGSOutTransactions
            DispRTGSAcno = 0
            DispRTGSAcName = ""
            DispCurrencyCode = ""
            ' The data layer returns the RTGS account number, its name and any error text through
            ' the ByRef arguments. The display fields are cleared first, so a failed lookup leaves
            ' them empty rather than holding values from an earlier call.
            If objRTGSOut.IsValidRTGSOutAcno(objA.CurrencyCode, rtgsRefAcno, rtgsAcName, em, True) Then
                DispRTGSAcno = rtgsRefAcno
                DispRTGSAcName = rtgsAcName
                DispCurrencyCode = objA.CurrencyCode.Trim
            Else
                ErrorStr = em
                IsValid = False
                Exit Function
            End If
            objRext = New dRTGSBankMaster

            ' The receiving-bank row stays in dt until after the branch checks, because its
            ' BankName is read at the end for DispRecBankName.
            dt = objRext.GetRecord(mvarRecBankCode, "")
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                ErrorStr = "Invalid Receive Bank Code"
                IsValid = False
                Exit Function
            End If

            ' MessageType 1 is checked against the RTGS flags and 2 against the NEFT flags. Any
            ' other value skips both the bank and the branch permission checks. A flag that is
            ' null or not numeric counts as 0, which refuses the transfer.
            If mvarMessageType = 1 Then
                If IIf(Not IsNumeric(dt.Rows(0)("allowrtgs")), 0, dt.Rows(0)("allowrtgs")) = 0 Then
                    ErrorStr = "RTGS Transaction Not Allowed for Receive Bank Code"
                    IsValid = False
                    Exit Function
                End If
            ElseIf mvarMessageType = 2 Then
                If IIf(Not IsNumeric(dt.Rows(0)("allowneft")), 0, dt.Rows(0)("allowneft")) = 0 Then
                    ErrorStr = "NEFT Transaction Not Allowed for Receive Bank Code"
                    IsValid = False
                    Exit Function
                End If
            End If
            ' The branch parameter row for TrnDate drives the remaining checks. It must carry
            ' BICCode, AllowRTGS, AllowNEFT, RTGSType, HolidayDate, HolidayType, the on-holiday
            ' and over-time flags, ClassIIIExpDate, and RTGSTime or NEFTTime. No row at all fails
            ' with a request to set the parameters.
            objRtgsW = GetRTGSParameter(mvarBranchCode, mvarTrnDate)

            If Not (objRtgsW Is Nothing OrElse objRtgsW.Rows.Count = 0) Then

                ' A branch without a BIC code cannot send either message type.
                If (IIf(IsDBNull(objRtgsW.Rows(0)("BICCode")), "", objRtgsW.Rows(0)("BICCode"))) = "" Then
                    ErrorStr = "Please Set Branch BIC Code"
                    IsValid = False
                    Exit Function
                End If

                If mvarMessageType = 1 Then
                    If IIf(Not IsNumeric(objRtgsW.Rows(0)("AllowRTGS")), 0, objRtgsW.Rows(0)("AllowRTGS")) = 0 Then
                        ErrorStr = "RTGS Transaction are Not Allowed"
                        IsValid = False
                        Exit Function
                    End If
                    ' RTGSType 0 blocks both message types, 2 blocks RTGS and 1 blocks NEFT. With
                    ' RTGSType 1, an RTGS transfer passes here while a NEFT transfer fails in the
                    ' next block.
                    If IIf(Not IsNumeric(objRtgsW.Rows(0)("RTGSType")), 0, objRtgsW.Rows(0)("RTGSType")) = 0 OrElse IIf(Not IsNumeric(objRtgsW.Rows(0)("RTGSType")), 0, objRtgsW.Rows(0)("RTGSType")) = 2 Then
                        ErrorStr = "RTGS Transaction are Not Allowed For Branch"
                        IsValid = False
                        Exit Function
                    End If
                ElseIf mvarMessageType = 2 Then
                    If IIf(Not IsNumeric(objRtgsW.Rows(0)("AllowNEFT")), 0, objRtgsW.Rows(0)("AllowNEFT")) = 0 Then
                        ErrorStr = "NEFT Transaction are Not Allowed"
                        IsValid = False
                        Exit Function
                    End If
                    If IIf(Not IsNumeric(objRtgsW.Rows(0)("RTGSType")), 0, objRtgsW.Rows(0)("RTGSType")) = 0 OrElse IIf(Not IsNumeric(objRtgsW.Rows(0)("RTGSType")), 0, objRtgsW.Rows(0)("RTGSType")) = 1 Then
                        ErrorStr = "NEFT Transaction are Not Allowed For Branch"
                        IsValid = False
                        Exit Function
                    End If
                End If

                ' On a holiday date, the certificate and time-window checks are skipped entirely.
                ' A combined holiday allows a message type only if that type's on-holiday flag is
                ' "1", and then adds a warning. A type-specific holiday applies only to the
                ' matching type, so a NEFT transfer on an RTGS-only holiday passes with no
                ' warning.
                If IsDate(objRtgsW.Rows(0)("HolidayDate")) = True Then

                    If GetIntegerValue(objRtgsW.Rows(0)("HolidayType")) = HolidayTypeEnum.RTGSNEFTHoliday_3 Then
                        If mvarMessageType = 1 Then
                            If objRtgsW.Rows(0)("AllowRTGSOnHoliday").ToString = "1" Then
                                WarningMessage2 &= "Today is RTGS/NEFT Holiday, RTGS will credit when Service is Resumed..|"
                            Else
                                ErrorStr = "Transaction are Not Allowed due to RTGS/NEFT Holiday."
                                IsValid = False
                                Exit Function
                            End If
                        ElseIf mvarMessageType = 2 Then
                            If objRtgsW.Rows(0)("AllowNEFTOnHoliday").ToString = "1" Then
                                WarningMessage2 &= "Today is RTGS/NEFT Holiday, NEFT will credit when Service is Resumed..|"
                            Else
                                ErrorStr = "Transaction are Not Allowed due to RTGS/NEFT Holiday."
                                IsValid = False
                                Exit Function
                            End If
                        Else
                            ' A combined holiday refuses any message type other than 1 or 2.
                            ErrorStr = "Transaction are Not Allowed due to RTGS/NEFT Holiday"
                            IsValid = False
                            Exit Function
                        End If

                    ElseIf mvarMessageType = 1 AndAlso GetIntegerValue(objRtgsW.Rows(0)("HolidayType")) = HolidayTypeEnum.RTGSHoliday_1 Then
                        If objRtgsW.Rows(0)("AllowRTGSOnHoliday").ToString = "1" Then
                            WarningMessage2 &= "Today is RTGS Holiday, RTGS will credit when Service is Resumed..|"
                        Else
                            ErrorStr = "Transaction are Not Allowed due to RTGS Holiday"
                            IsValid = False
                            Exit Function
                        End If

                    ElseIf mvarMessageType = 2 AndAlso GetIntegerValue(objRtgsW.Rows(0)("HolidayType")) = HolidayTypeEnum.NEFTHoliday_2 Then
                        If objRtgsW.Rows(0)("AllowNEFTOnHoliday").ToString = "1" Then
                            WarningMessage2 &= "Today is NEFT Holiday, NEFT will credit when Service is Resumed..|"
                        Else
                            ErrorStr = "Transaction are Not Allowed due to NEFT Holiday"
                            IsValid = False
                            Exit Function
                        End If
                    End If

                Else
                    ' When ClassIIIExpDate holds a date, only the expiry is checked and the
                    ' weekday time window below is not. A TrnDate on the expiry day itself still
                    ' passes.
                    If IsDate(objRtgsW.Rows(0)("ClassIIIExpDate")) = True Then
                        If mvarTrnDate <= CDate(objRtgsW.Rows(0)("ClassIIIExpDate")) Then

                        Else
                            ErrorStr = "Branch Class III Certificate Expired"
                            IsValid = False
                            Exit Function
                        End If
                    Else
                        Dim splitTime As String()
                        If mvarMessageType = 1 Then
                            splitTime = (IIf(IsDBNull(objRtgsW.Rows(0)("RTGSTime")), "", objRtgsW.Rows(0)("RTGSTime"))).Split("^")
                            ETitle = "RTGS "
                        ElseIf mvarMessageType = 2 Then
                            splitTime = (IIf(IsDBNull(objRtgsW.Rows(0)("NEFTTime")), "", objRtgsW.Rows(0)("NEFTTime"))).Split("^")
                            ETitle = "NEFT "
                        End If
                        ' The branch time setting holds one "^"-separated entry per weekday,
                        ' indexed by DayOfWeek with Sunday at 0, so it needs an entry for every
                        ' day up to Saturday. Each entry is "start-end" in hours.minutes, such as
                        ' "9.00-16.30". A day index past the stored entries throws, and the error
                        ' is rethrown through LANVOVEXError.
                        If splitTime(TrnDate.DayOfWeek).Trim <> "" Then
                            ' The part before "-" is the opening time and the part after it is the
                            ' closing time, for either message type.
                            RTGSCutOffTime = splitTime(mvarTrnDate.DayOfWeek).Split("-")(0)
                            NEFTCutOffTime = splitTime(mvarTrnDate.DayOfWeek).Split("-")(1)
                            ' The clock time is built as hours.minutes with two-digit minutes so
                            ' it compares as a number: 9:05 becomes 9.05, not 9.5. With the entry
                            ' "9.00-16.30", 16:30 passes and 16:31 (16.31) falls outside. The
                            ' check uses the server clock, not TrnDate.
                            If Val((Now.Hour) & "." & Now.Minute.ToString.PadLeft(2, "0")) >= RTGSCutOffTime AndAlso Val((Now.Hour) & "." & Now.Minute.ToString.PadLeft(2, "0")) <= NEFTCutOffTime Then

                            Else
                                ' Outside the window, a message type whose over-time flag is "1"
                                ' passes with a warning. Otherwise validation fails.
                                If mvarMessageType = 1 AndAlso objRtgsW.Rows(0)("AllowRTGSOverTimeLimit").ToString = "1" Then
                                    WarningMessage2 &= ETitle & "Time Limit Is Over. RTGS will credit when Service is Resumed..|"
                                ElseIf mvarMessageType = 2 AndAlso objRtgsW.Rows(0)("AllowNEFTOverTimeLimit").ToString = "1" Then
                                    WarningMessage2 &= ETitle & "Time Limit Is Over. NEFT will credit when Service is Resumed..|"
                                Else
                                    ErrorStr = ETitle & "Time Limit Is Over"
                                    IsValid = False
                                    Exit Function

                                End If

                            End If

                        Else
                            ErrorStr = ETitle & "Time Limit Parameter Not Set"
                            IsValid = False
                            Exit Function
                        End If

                    End If
                End If
            Else
                ErrorStr = "Please Set RTGS/NEFT Parameter"
                IsValid = False
                Exit Function
            End If
            ' Reached only when every branch check has passed. The bank name comes from the
            ' receiving-bank row read earlier.
            DispRecBankName = IIf(IsDBNull(dt.Rows(0)("BankName")), "", dt.Rows(0)("BankName"))
            objRext = Nothing
            dt = Nothing

            ' During authorisation this debit-leg check is skipped, because PassReturnReject
            ' builds and validates its own posting.
            If pFromAuthorisation = False Then
                objTran = New bDailyTransactions
                With objTran
                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .AcNo = mvarDrAcno
                    ' CrDr 6 and TrnType 3 differ from the Debit and TrnType 5 that
                    ' PassReturnReject uses when posting. This object is only validated here and
                    ' never inserted.
                    .CrDr = 6
                    .TrnType = 3
                    .Amount = mvarTransAmount
                    ' For bank nature CBSInd2_11, the charges are netted from the amount: a
                    ' transfer of 10000 with charges of 25 is checked as 9975.
                    If GetBankNature = BankProcessInEnum.CBSInd2_11 Then
                        .Amount = mvarTransAmount - mvarChargesAmt
                    End If

                    ' The four particulars are joined with single spaces and the result is
                    ' trimmed, so empty trailing parts leave no extra space. Empty parts in the
                    ' middle still leave double spaces, for example "a  b".
                    .Particulars = Particulars1.Trim & " " & Particulars2.Trim & " " & Particulars3.Trim & " " & Particulars4.Trim
                    .Particulars = .Particulars.Trim
                    .EntryNode = mvarEntryNode
                    .OperatorID = mvarEntryOpr
                    .VoucherType = 1050
                    ' A caller channel of 1003 is recorded as the voucher source. Every other
                    ' channel records the RTGS out module.
                    If mChannel = 1003 Then
                        .VoucherTakenFrom = 1003
                    Else
                        .VoucherTakenFrom = ModuleTypesEnum.RTGSOut_42
                    End If
                    .TrnProcessType = TransProcessEnum.Cash_DR_Payment_1
                    .ChequeNumber = ChequeNo
                    .ChequeDate = ChequeDate
                    If .IsValid = False Then
                        ErrorStr = .ErrorStr
                        IsValid = False
                        Exit Function
                    End If
                    ' Warnings from the daily-transaction check come before the branch warnings,
                    ' separated by "|".
                    WarningMessage = WarningMessage & .WarningMessages & "|" & WarningMessage2
                End With
            End If

            IsValid = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objA = Nothing
            objRTGSOut = Nothing
            objTran = Nothing
            objRext = Nothing
            dt = Nothing
            ' The parameter table is cleared and disposed here on every exit, including the early
            ' returns.
            If Not objRtgsW Is Nothing Then
                Call objRtgsW.Rows.Clear()
                Call objRtgsW.Dispose()
                objRtgsW = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's next reference number for the branch unchanged, wrapping any
    ''' exception with the module name.
    ''' </summary>
    Public Function GetNextReferenceNumber(ByVal pBranchCode As Integer) As Long
        Try
            Dim objData As New dRTGSOutTransactions
            GetNextReferenceNumber = objData.GetNextReferenceNumber(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextReferenceNumber", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's list of transfers for authorisation on the given date and branch.
    ''' pSpr defaults to 0 and is passed through.
    ''' </summary>
    Public Function GetListForAuthoirsation(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Dim objData As New dRTGSOutTransactions
            GetListForAuthoirsation = objData.GetListForAuthoirsation(pTrnDate, pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Inside this method, the MessageType parameter hides the MessageType property of the same
    ''' name.
    ''' </summary>
    Public Function GetRecordsForMessages(ByVal MessageType As RTGSMessageType) As DataTable
        Try
            Dim objData As New dRTGSOutTransactions
            GetRecordsForMessages = objData.GetRecordsForMessages(MessageType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForMessages", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Loads by reference number alone, without a branch code, and fills the fields the same way
    ''' GetRecord does.
    ''' </summary>
    Public Function GetBranchRefNo(ByVal pBranchRefNo As Double) As Boolean
        Dim objData As dRTGSOutTransactions
        Try

            objData = New dRTGSOutTransactions
            dtMain = objData.GetBranchRefNo(pBranchRefNo)
            If dtMain Is Nothing OrElse dtMain.Rows.Count = 0 Then
                ErrorStr = "Record Not Found"
                GetBranchRefNo = False
                Exit Function
            End If
            FillProperties()
            GetBranchRefNo = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchRefNo", gModuleName)
        Finally
            objData = Nothing
        End Try

    End Function
    Public Function GetUnApprovedTransactions() As DataTable
        Dim objData As New dRTGSOutTransactions
        Try
            GetUnApprovedTransactions = objData.GetUnApprovedTransactions
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnApprovedTransactions", gModuleName)
        Finally
            objData = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Both filters are optional: trnDate defaults to the default Date and RefNo to "". They are
    ''' passed through as they are, so the data layer decides what those defaults select.
    ''' </summary>
    Public Function GetReturnList(Optional trnDate As Date = Nothing, Optional RefNo As String = "") As DataTable
        Dim objData As New dRTGSOutTransactions
        Try
            GetReturnList = objData.GetReturnList(trnDate, RefNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReturnList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects a stored transfer. It reloads the row, refuses when the authoriser is
    ''' the entry operator, and reruns IsValid(True) so the RTGS account and currency fields are
    ''' current. A rejection saves the row with Status 0 and Authorised 1 and posts nothing. A pass
    ''' posts a debit to the customer account and a credit to DispRTGSAcno through one
    ''' bDailyTransactions object, then saves the row with Status 3, Authorised 1 and the debit's
    ''' scroll ID.
    ''' </summary>
    Public Function PassReturnReject(ByVal iPassRej As TransactionPassRejectEnum, ByVal pBranchCode As Integer, ByVal pBranchRefNo As Long, ByVal pAuthoNode As Integer, ByVal pAuthoOpr As Integer) As Boolean
        Dim objData As dRTGSOutTransactions
        Dim objT As bDailyTransactions
        Dim SID As Long
        Try
            objData = New dRTGSOutTransactions
            dtMain = objData.GetRecord(pBranchCode, pBranchRefNo)
            If dtMain Is Nothing OrElse dtMain.Rows.Count = 0 Then
                ErrorStr = "Specifed Record Not Found For Authorisation"
                PassReturnReject = False
                Exit Function
            End If
            FillProperties()
            ' Maker-checker rule: a transfer entered by operator 12 cannot be passed or rejected
            ' by operator 12.
            If mvarEntryOpr = pAuthoOpr Then
                ErrorStr = "Entry operator and authoriser can not be same."
                PassReturnReject = False
                Exit Function
            End If
            If IsValid(True) = False Then
                PassReturnReject = False
                Exit Function
            End If

            ' The authoriser details and Status 3 are set on both paths. A rejection then
            ' overrides Status with 0.
            dtMain.Rows(0)("AuthoNode") = pAuthoNode
            dtMain.Rows(0)("AuthoOpr") = pAuthoOpr
            dtMain.Rows(0)("AuthoTime") = Now
            dtMain.Rows(0)("Status") = 3
            If iPassRej = TransactionPassRejectEnum.Reject Then
                dtMain.Rows(0)("Status") = 0
                dtMain.Rows(0)("Authorised") = 1
                PassReturnReject = objData.InsertUpdateRecord(dtMain)
                Exit Function
            End If
            objT = New bDailyTransactions
            With objT
                .BranchCode = mvarBranchCode
                .TrnDate = mvarTrnDate
                .AcNo = mvarDrAcno
                .CrDr = TransactionNatureEnum.Debit
                .TrnType = 5
                .Amount = mvarTransAmount
                ' The debit amount is netted the same way as in IsValid, so 10000 less charges of
                ' 25 posts 9975.
                If GetBankNature = BankProcessInEnum.CBSInd2_11 Then
                    .Amount = mvarTransAmount - mvarChargesAmt
                End If

                .ChequeNumber = mvarChequeNo
                .ChequeDate = mvarChequeDate
                .Particulars = Particulars1.Trim & " " & Particulars2.Trim & " " & Particulars3.Trim & " " & Particulars4.Trim
                .Particulars = .Particulars.Trim
                .EntryNode = mvarEntryNode
                .OperatorID = mvarEntryOpr
                .AuthorisationNode = pAuthoNode
                .Supervisor = pAuthoOpr
                .VoucherType = 1050
                .VoucherTakenFrom = ModuleTypesEnum.RTGSOut_42
                .TrnProcessType = TransProcessEnum.Transfer_Dr_5
                .Authorised = 1
                ' DispCurrencyCode was set by the IsValid(True) call above. The rate is fixed at
                ' 1, so the currency amount equals the posted amount.
                .CurrencyCode = DispCurrencyCode
                .CurrencyRate = 1
                .CurrencyAmount = mvarTransAmount
                If GetBankNature() = BankProcessInEnum.CBSInd2_11 Then
                    .CurrencyAmount = mvarTransAmount - mvarChargesAmt
                End If
                .EntryTime = mvarEntryTime
                If .IsValid = False Then
                    ErrorStr = .ErrorStr
                    PassReturnReject = False
                    Exit Function
                End If

                ' IsPassing runs its own checks after IsValid. If either fails, the transfer row
                ' is not saved and the authoriser values stay only in memory.
                If .IsPassing(False, pAuthoOpr, "") = False Then
                    ErrorStr = .ErrorStr
                    PassReturnReject = False
                    Exit Function
                End If

                .TrnProcessType = TransProcessEnum.Transfer_Dr_5

                ' The debit's ScrollID is captured right after its insert, before the object is
                ' reused for the credit. That ID is what gets stored on the transfer row.
                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    SID = .ScrollID

                    ' The credit keeps the branch, date, operators and process type already set on
                    ' the object, and changes only the account, side, amount, cheque, particulars
                    ' and voucher type. Its particulars quote the TrnAuto value the object holds
                    ' after the debit insert.
                    .AcNo = DispRTGSAcno
                    .CrDr = TransactionNatureEnum.Credit
                    .Amount = mvarTransAmount
                    If GetBankNature = BankProcessInEnum.CBSInd2_11 Then
                        .Amount = mvarTransAmount - mvarChargesAmt
                    End If

                    .ChequeNumber = 0
                    .ChequeDate = Nothing
                    .Particulars = "Credit RTGS Return Against Trans# " & .TrnAuto
                    .VoucherType = 1
                    .VoucherTakenFrom = ModuleTypesEnum.RTGSOut_42
                    .TrnProcessType = TransProcessEnum.Transfer_Dr_5
                    .Authorised = 1
                    .EntryTime = mvarEntryTime
                    ' If the credit insert fails, control jumps to Last and the function returns
                    ' its default False without saving the transfer row.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = False Then GoTo Last
                    dtMain.Rows(0)("Authorised") = 1
                    dtMain.Rows(0)("DailyScrollID") = SID
                    DailyScrollID = SID
                    PassReturnReject = objData.InsertUpdateRecord(dtMain)
                    Exit Function

                End If
                ' Reached when the debit insert fails. The daily transaction's error text is
                ' passed on.
                ErrorStr = .ErrorStr
                PassReturnReject = False
                Exit Function
Last:
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        Finally
            objData = Nothing
            objT = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Posts one system-generated debit voucher of crChgAmt to dblPLAc. The voucher's cheque date
    ''' is the branch working date from FetchWorkingDate, it carries crActualAmt as the actual
    ''' charge, and it takes intScrollId and intTDBatchNumber as given. OperatorID is taken from
    ''' pSuper and Supervisor from lgOpr.
    ''' </summary>
    Public Function GenerateChargesVouchers(ByVal lgBranchId As Integer, ByVal dblAcNo As Double, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer,
                                 ByVal crChgAmt As Decimal, ByVal crActualAmt As Decimal, ByVal intScrollId As Integer, ByVal intTDBatchNumber As Integer, ByVal pSuper As Integer, ByVal dblPLAc As Double, ByVal mParticulars As String) As Boolean
        Dim lSystemDate As Object
        Dim mtrnkeys As String = ""
        Dim objPCh As bPendingCharges = Nothing
        Dim objT As bDailyTransactions = Nothing
        Try
            GenerateChargesVouchers = False
            lSystemDate = FetchWorkingDate(lgBranchId)
            ' A charge of 0 or less, or an account number of 0 or less, posts nothing and returns
            ' False.
            If crChgAmt > 0 And dblPLAc > 0 Then
                objT = New bDailyTransactions
                With objT
                    .BranchCode = lgBranchId
                    .AcNo = dblPLAc
                    .CrDr = TransactionNatureEnum.Debit
                    .Amount = crChgAmt
                    .TrnType = 15
                    .BranchCode = lgBranchId
                    .OperatorID = pSuper
                    .Supervisor = lgOpr
                    .TrnProcessType = TransProcessEnum.Transfer_Dr_5
                    .SystemGenerated = 1
                    .ChequeDate = lSystemDate
                    .EntryNode = lgTerminalNo
                    .AuthorisationNode = lgTerminalNo
                    .AuthorisationTime = Now
                    .ActualCharge = crActualAmt
                    If mChannel > 0 Then
                        .ChannelID = mChannel
                        .ChannelSubID = mSubChannel
                    End If
                    .Particulars = "RTGS OUT Transaction Charges:Acno #" & dblAcNo & mParticulars
                    .VoucherType = 1
                    ' The instance's MessageType property picks the voucher source: 1 records the
                    ' RTGS out module, and any other value, including 0, records the NEFT out
                    ' module. It must therefore be set before calling.
                    If MessageType = 1 Then
                        .VoucherTakenFrom = ModuleTypesEnum.RTGSOut_42
                    Else
                        .VoucherTakenFrom = ModuleTypesEnum.NEFTOut_93
                    End If
                    .ScrollID = intScrollId
                    .TDBatchNumber = intTDBatchNumber
                    ' The method returns True once this insert has been attempted, whatever the
                    ' insert returns.
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
                GenerateChargesVouchers = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateChargesVouchers", gModuleName)
        Finally
            objT = Nothing
            objPCh = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works out the spendable balance after a charge as ClearBalance + FlexiBalance + DrawingPower
    ''' - pChgAmt - FreezingAmount, and returns True when it is negative. For 1000 clear, 500
    ''' drawing power, a charge of 25 and 200 frozen, the result is 1275, so the balance is not
    ''' short. For 100 clear and a charge of 150 with nothing else, it is -50, so the result is True
    ''' and -50 goes into message Msg0262. An account that cannot be loaded returns False.
    ''' </summary>
    Private Function IsBalanceShort(ByVal pAcNo As Object, ByRef sOutAcMsg As Object, ByVal pChgAmt As Object) As Boolean
        Dim vBalance As Decimal
        Dim objAcc As bAccounts
        Try
            objAcc = New bAccounts
            If objAcc.GetRecord(pAcNo, Nothing, 0, 0, True, True) Then
                With objAcc.AccountMaster
                    ' A dead account only sets a message and does not by itself make the result
                    ' True. If the balance is also short, that message is replaced by the shortage
                    ' message.
                    If objAcc.Status = AccountStatusEnum.DeadAccount_2 Then
                        sOutAcMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg0261") & "|"
                    End If
                    vBalance = .ClearBalance + .FlexiBalance + .DrawingPower - pChgAmt - .FreezingAmount
                    If vBalance < 0 Then
                        IsBalanceShort = True
                        sOutAcMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0262"), vBalance)
                    End If
                End With
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBalanceShort", gModuleName)
        Finally
            objAcc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Binds the remark rows from the data layer to the given drop-down, showing Reason as the text
    ''' and returning CodeNo as the selected value. The data layer is asked with 0.
    ''' </summary>
    Public Sub GetRemarkData(ByRef objList As System.Web.UI.WebControls.DropDownList, Optional ByVal pType As Integer = 0)
        Dim objData As New dRTGSOutTransactions
        Try
            objList.DataSource = objData.GetRemarkData(0)
            objList.DataTextField = "Reason"
            objList.DataValueField = "CodeNo"
            objList.DataBind()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRemarkData", gModuleName)
        Finally
            objData = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Hands back the data layer's account number unchanged, wrapping any exception with the module
    ''' name.
    ''' </summary>
    Public Function GetOtherCustGLACNo() As Long
        Dim objData As New dRTGSOutTransactions
        Try
            GetOtherCustGLACNo = objData.GetOtherCustGLACNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOtherCustGLACNo", gModuleName)
        Finally
            objData = Nothing

        End Try
    End Function

    Public Function GetRTGSMinimumAmount() As Long
        Dim objData As New dRTGSOutTransactions
        Try
            GetRTGSMinimumAmount = objData.GetRTGSMinimumAmount

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSMinimumAmount", gModuleName)
        Finally
            objData = Nothing

        End Try
    End Function
    ''' <summary>
    ''' IsValid reads many columns from the first row returned here, so any change to the underlying
    ''' query must keep those columns.
    ''' </summary>
    Public Function GetRTGSParameter(ByVal pBranchCode As Integer, ByVal pWorkingDate As Object) As DataTable
        Dim objData As New dRTGSOutTransactions
        Try
            Return objData.GetRTGSParameter(pBranchCode, pWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSParameter", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the branch's RTGSType straight from the data layer. IsValid reads the same setting
    ''' from the parameter row instead.
    ''' </summary>
    Public Function GetRTGSType(ByVal pBranchCode As Integer) As Integer
        Dim objData As New dRTGSOutTransactions
        Try
            GetRTGSType = objData.GetRTGSType(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSType", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The charges pattern comes back through the ByRef argument, and the Boolean result is the
    ''' data layer's own.
    ''' </summary>
    Public Function GetChargesPattern(ByRef pChargesPattern As Object) As Boolean
        Dim objData As New dRTGSOutTransactions
        Try
            GetChargesPattern = objData.GetChargesPattern(pChargesPattern)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargesPattern", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's holiday answer for the working date it is given.
    ''' </summary>
    Public Function CheckRTGSHoliday(ByRef pWorkingDate As Object) As Boolean
        Dim objData As New dRTGSOutTransactions
        Try
            CheckRTGSHoliday = objData.CheckRTGSHoliday(pWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRTGSHoliday", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' pAcNo is a Long here, while DrAcno is a Double elsewhere in this class. The optional
    ''' BranchRefNo parameter hides the property of the same name and defaults to 0, and it is
    ''' passed through with the cheque number.
    ''' </summary>
    Public Function ValidateChequeNumber(ByRef pAcNo As Long, ByVal pChequeNo As String, Optional ByVal BranchRefNo As Long = 0) As Boolean
        Dim objData As New dRTGSOutTransactions
        Try
            Return objData.ValidateChequeNumber(pAcNo, pChequeNo, BranchRefNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRTGSHoliday", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
