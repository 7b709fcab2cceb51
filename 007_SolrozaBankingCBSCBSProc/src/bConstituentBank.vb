' Holds one constituent bank record as typed properties and moves it to and from a one-row
' DataTable kept in rsMain, with a new dConstituentBank doing each database read or write. A load
' (GetRecord or GetRecordByGlAcNo) fetches the table, and FillProperties copies row 0 into the
' properties, turning nulls into 0 or empty strings. A save (InsertUpdateRecord) runs the reverse
' mapping through FillRs, turning 0 and empty strings back into nulls, and hands the table to the
' data layer. PassReject chains the two: it loads, stamps the authorisation fields and saves.
' Option Strict Off is what lets the Object results of IIf be assigned to these typed properties
' through implicit conversions.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums


''' <summary>
''' Each instance carries state between calls: the table from the last load is the one the next save
''' writes. FillRs writes no BankCode column, so the bank an update reaches depends on the row held
''' in rsMain, not on the BankCode property.
''' </summary>
Public Class bConstituentBank
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed to every LANVOVEXError call so that rethrown errors name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bConstituentBank"
    ''' <summary>
    ''' Set only through BankCode and never filled from the table. InsertUpdateRecord uses it only
    ''' when rsMain is still Nothing.
    ''' </summary>
    Private mvarBankCode As Integer
    Private mvarName As String
    Private mvarAddress1 As String
    Private mvarAddress2 As String
    Private mvarAddress3 As String
    Private mvarCity As String
    Private mvarState As String
    Private mvarPin As String
    Private mvarPhone1 As String
    Private mvarPhone2 As String
    Private mvarFax As String
    Private mvarTelex As String
    Private mvarTelegraph As String
    Private mvarEmail As String
    Private mvarAlphaCode As String
    Private mvarCityCode As Short
    Private mvarRBIClgCode As Integer
    Private mvarRBICode As Integer
    Private mvarDDIssueBankLimit As Decimal
    Private mvarChargesPatternNo As Integer
    Private mvarGLAcNo As Double
    Private mvarDDPrint As Short
    Private mvarPrtName As String
    Private mvarAdviceAlpha As String
    Private mvarAdviceNo As String
    ''' <summary>
    ''' Object rather than Date so that it can hold DBNull read from the table unchanged.
    ''' </summary>
    Private mvarLastAdviceDate As Object
    Private mvarMinBal As Decimal
    Private mvarLimitOnSingleDDIssue As Decimal
    Private mvarLimitOnSingleDDPay As Decimal
    Private mvarOutwardBillsYN As Short
    Private mvarInwardBillsYN As Short
    Private mvarTTIssueYN As Short
    Private mvarTTPayYN As Short
    Private mvarLimitOnSingleTTIssue As Decimal
    Private mvarLimitOnSingleTTPay As Decimal
    Private mvarTTChargesPattern As Integer
    Private mvarCommRecPLAc As Double
    Private mvarCommPayPLAc As Double
    Private mvarExchangeRecPLAc As Double
    Private mvarExchangePayPLAc As Double
    Private mvarPanToCashAmount As Double
    Private mvarProtectionNoYN As Short
    Private mvarBrwiseLimitChkYN As Short
    ''' <summary>
    ''' Holds the StatusEnum values that PassReject assigns, stored as a Byte.
    ''' </summary>
    Private mvarStatus As Byte
    Private mvarOperator As Integer
    ''' <summary>
    ''' Stored as a Byte although the Authorised property is a Short, so setting a value outside 0
    ''' to 255 throws OverflowException at the implicit conversion.
    ''' </summary>
    Private mvarAuthorised As Byte
    Private mvarAuthorisationDate As Object
    Private mvarSupervisor As Integer
    Private mvarDDPrintFile As String
    Private mvarDDAdviceFile As String
    Private mvarDDAsciiFile As String

    ''' <summary>
    ''' Set through the IsNodal property, which takes an Object, so any value assigned there is
    ''' converted to Byte and fails if it is not numeric or not in 0 to 255.
    ''' </summary>
    Private mvarIsNodal As Byte


    Private mvarAcNo As Double
    Private mvarDDBCPrintReq As Short

    ''' <summary>
    ''' Unlike most numeric fields, FillRs writes this value as is, so 0 is stored as 0 and not as
    ''' null.
    ''' </summary>
    Private mvarApexBankCode As Integer '0004409

    Private ErrorStr As String
    Private mvarPayableAtPar As Integer
    Private mvarInstrumentAlpha As String
    Private mvarInstruMentNo As String

    Private mvarIsMas As Byte
    ''' <summary>
    ''' The table from the last load or save. Only Rows(0) is ever read or written, and
    ''' FillProperties, FillRs and InsertUpdateRecord all work on this one shared table.
    ''' </summary>
    Private rsMain As DataTable


    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Address1 = mvarAddress1
        End Get
        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Address2 = mvarAddress2
        End Get
        Set(ByVal Value As String)
            mvarAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Address3 = mvarAddress3
        End Get
        Set(ByVal Value As String)
            mvarAddress3 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property

    Public Property State() As String
        Get
            State = mvarState
        End Get
        Set(ByVal Value As String)
            mvarState = Value
        End Set
    End Property

    Public Property Pin() As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal Value As String)
            mvarPin = Value
        End Set
    End Property

    Public Property Phone1() As String
        Get
            Phone1 = mvarPhone1
        End Get
        Set(ByVal Value As String)
            mvarPhone1 = Value
        End Set
    End Property

    Public Property Phone2() As String
        Get
            Phone2 = mvarPhone2
        End Get
        Set(ByVal Value As String)
            mvarPhone2 = Value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Fax = mvarFax
        End Get
        Set(ByVal Value As String)
            mvarFax = Value
        End Set
    End Property

    Public Property Telex() As String
        Get
            Telex = mvarTelex
        End Get
        Set(ByVal Value As String)
            mvarTelex = Value
        End Set
    End Property

    Public Property Telegraph() As String
        Get
            Telegraph = mvarTelegraph
        End Get
        Set(ByVal Value As String)
            mvarTelegraph = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Email = mvarEmail
        End Get
        Set(ByVal Value As String)
            mvarEmail = Value
        End Set
    End Property

    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)
            mvarAlphaCode = Value
        End Set
    End Property

    Public Property CityCode() As Short
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCityCode = Value
        End Set
    End Property

    Public Property RBIClgCode() As Integer
        Get
            RBIClgCode = mvarRBIClgCode
        End Get
        Set(ByVal Value As Integer)
            mvarRBIClgCode = Value
        End Set
    End Property

    Public Property RBICode() As Integer
        Get
            RBICode = mvarRBICode
        End Get
        Set(ByVal Value As Integer)
            mvarRBICode = Value
        End Set
    End Property

    Public Property DDIssueBankLimit() As Decimal
        Get
            DDIssueBankLimit = mvarDDIssueBankLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarDDIssueBankLimit = Value
        End Set
    End Property

    Public Property ChargesPatternNo() As Integer
        Get
            ChargesPatternNo = mvarChargesPatternNo
        End Get
        Set(ByVal Value As Integer)
            mvarChargesPatternNo = Value
        End Set
    End Property

    Public Property GlAcNo() As Double
        Get
            GlAcNo = mvarGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarGLAcNo = Value
        End Set
    End Property

    Public Property DDPrint() As Short
        Get
            DDPrint = mvarDDPrint
        End Get
        Set(ByVal Value As Short)
            mvarDDPrint = Value
        End Set
    End Property

    Public Property PrtName() As String
        Get
            PrtName = mvarPrtName
        End Get
        Set(ByVal Value As String)
            mvarPrtName = Value
        End Set
    End Property

    Public Property AdviceAlpha() As String
        Get
            AdviceAlpha = mvarAdviceAlpha
        End Get
        Set(ByVal Value As String)
            mvarAdviceAlpha = Value
        End Set
    End Property

    Public Property AdviceNo() As String
        Get
            AdviceNo = mvarAdviceNo
        End Get
        Set(ByVal Value As String)
            mvarAdviceNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Object so that a null date from the table survives the round trip through FillProperties and
    ''' FillRs.
    ''' </summary>
    Public Property LastAdviceDate() As Object
        Get
            LastAdviceDate = mvarLastAdviceDate
        End Get
        Set(ByVal Value As Object)
            mvarLastAdviceDate = Value
        End Set
    End Property

    Public Property MinBal() As Decimal
        Get
            MinBal = mvarMinBal
        End Get
        Set(ByVal Value As Decimal)
            mvarMinBal = Value
        End Set
    End Property

    Public Property LimitOnSingleDDIssue() As Decimal
        Get
            LimitOnSingleDDIssue = mvarLimitOnSingleDDIssue
        End Get
        Set(ByVal Value As Decimal)
            mvarLimitOnSingleDDIssue = Value
        End Set
    End Property

    Public Property LimitOnSingleDDPay() As Decimal
        Get
            LimitOnSingleDDPay = mvarLimitOnSingleDDPay
        End Get
        Set(ByVal Value As Decimal)
            mvarLimitOnSingleDDPay = Value
        End Set
    End Property

    Public Property OutwardBillsYN() As Short
        Get
            OutwardBillsYN = mvarOutwardBillsYN
        End Get
        Set(ByVal Value As Short)
            mvarOutwardBillsYN = Value
        End Set
    End Property

    Public Property InwardBillsYN() As Short
        Get
            InwardBillsYN = mvarInwardBillsYN
        End Get
        Set(ByVal Value As Short)
            mvarInwardBillsYN = Value
        End Set
    End Property

    Public Property TTIssueYN() As Short
        Get
            TTIssueYN = mvarTTIssueYN
        End Get
        Set(ByVal Value As Short)
            mvarTTIssueYN = Value
        End Set
    End Property

    Public Property TTPayYN() As Short
        Get
            TTPayYN = mvarTTPayYN
        End Get
        Set(ByVal Value As Short)
            mvarTTPayYN = Value
        End Set
    End Property

    Public Property LimitOnSingleTTIssue() As Decimal
        Get
            LimitOnSingleTTIssue = mvarLimitOnSingleTTIssue
        End Get
        Set(ByVal Value As Decimal)
            mvarLimitOnSingleTTIssue = Value
        End Set
    End Property

    Public Property LimitOnSingleTTPay() As Decimal
        Get
            LimitOnSingleTTPay = mvarLimitOnSingleTTPay
        End Get
        Set(ByVal Value As Decimal)
            mvarLimitOnSingleTTPay = Value
        End Set
    End Property

    Public Property TTChargesPattern() As Integer
        Get
            TTChargesPattern = mvarTTChargesPattern
        End Get
        Set(ByVal Value As Integer)
            mvarTTChargesPattern = Value
        End Set
    End Property

    Public Property CommRecPLAc() As Double
        Get
            CommRecPLAc = mvarCommRecPLAc
        End Get
        Set(ByVal Value As Double)
            mvarCommRecPLAc = Value
        End Set
    End Property

    Public Property CommPayPLAc() As Double
        Get
            CommPayPLAc = mvarCommPayPLAc
        End Get
        Set(ByVal Value As Double)
            mvarCommPayPLAc = Value
        End Set
    End Property

    Public Property ExchangeRecPLAc() As Double
        Get
            ExchangeRecPLAc = mvarExchangeRecPLAc
        End Get
        Set(ByVal Value As Double)
            mvarExchangeRecPLAc = Value
        End Set
    End Property

    Public Property ExchangePayPLAc() As Double
        Get
            ExchangePayPLAc = mvarExchangePayPLAc
        End Get
        Set(ByVal Value As Double)
            mvarExchangePayPLAc = Value
        End Set
    End Property

    Public Property PanToCashAmount() As Double
        Get
            PanToCashAmount = mvarPanToCashAmount
        End Get
        Set(ByVal Value As Double)
            mvarPanToCashAmount = Value
        End Set
    End Property

    Public Property ProtectionNoYN() As Short
        Get
            ProtectionNoYN = mvarProtectionNoYN
        End Get
        Set(ByVal Value As Short)
            mvarProtectionNoYN = Value
        End Set
    End Property

    Public Property BrwiseLimitChkYN() As Short
        Get
            BrwiseLimitChkYN = mvarBrwiseLimitChkYN
        End Get
        Set(ByVal Value As Short)
            mvarBrwiseLimitChkYN = Value
        End Set
    End Property

    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Byte)
            mvarStatus = Value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    ''' <summary>
    ''' The Short value is narrowed into the Byte field, so values above 255 or below 0 throw on
    ''' set.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Object so that it can hold whatever GetDateForDB returns, or the working date that
    ''' PassReject assigns.
    ''' </summary>
    Public Property AuthorisationDate() As Object
        Get
            AuthorisationDate = mvarAuthorisationDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationDate = Value
        End Set
    End Property

    Public Property DDPrintFile() As String
        Get
            DDPrintFile = mvarDDPrintFile
        End Get
        Set(ByVal Value As String)
            mvarDDPrintFile = Value
        End Set
    End Property

    Public Property DDAdviceFile() As String
        Get
            DDAdviceFile = mvarDDAdviceFile
        End Get
        Set(ByVal Value As String)
            mvarDDAdviceFile = Value
        End Set
    End Property

    Public Property DDAsciiFile() As String
        Get
            DDAsciiFile = mvarDDAsciiFile
        End Get
        Set(ByVal Value As String)
            mvarDDAsciiFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Object but backed by a Byte. FillRs compares it with 0 through late binding,
    ''' which Option Strict Off allows.
    ''' </summary>
    Public Property IsNodal() As Object
        Get
            IsNodal = mvarIsNodal
        End Get
        Set(ByVal Value As Object)
            mvarIsNodal = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property PayableAtPar() As Integer
        Get
            PayableAtPar = mvarPayableAtPar
        End Get
        Set(ByVal Value As Integer)
            mvarPayableAtPar = Value
        End Set
    End Property

    Public Property InstrumentAlpha() As String
        Get
            InstrumentAlpha = mvarInstrumentAlpha
        End Get
        Set(ByVal Value As String)
            mvarInstrumentAlpha = Value
        End Set
    End Property

    Public Property InstrumentNo() As String
        Get
            InstrumentNo = mvarInstruMentNo
        End Get
        Set(ByVal Value As String)
            mvarInstruMentNo = Value
        End Set
    End Property

    Public Property DDBCPrintReq() As Short
        Get
            DDBCPrintReq = mvarDDBCPrintReq
        End Get
        Set(ByVal Value As Short)
            mvarDDBCPrintReq = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike most codes, this one is written to the row even when it is 0.
    ''' </summary>
    Public Property ApexBankCode() As Integer '0004409
        Get
            ApexBankCode = mvarApexBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarApexBankCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Written to the row as is, like ApexBankCode, so 0 is kept as 0.
    ''' </summary>
    Public Property IsMas() As Byte
        Get
            IsMas = mvarIsMas
        End Get
        Set(ByVal Value As Byte)
            mvarIsMas = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties. Every caller checks that the table has at
    ''' least one row before calling, because Rows(0) throws on an empty table. Fields the row does
    ''' not supply, such as BankCode and DDAdviceFile, keep their previous values.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' String columns that are null become empty strings, which FillRs later turns back
                ' into nulls. For example, a null Address2 reads as "" and is written back as
                ' DBNull.
                Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                Address1 = IIf(IsDBNull(.Rows(0).Item("Address1")), "", .Rows(0).Item("Address1"))
                Address2 = IIf(IsDBNull(.Rows(0).Item("Address2")), "", .Rows(0).Item("Address2"))
                Address3 = IIf(IsDBNull(.Rows(0).Item("Address3")), "", .Rows(0).Item("Address3"))
                City = IIf(IsDBNull(.Rows(0).Item("City")), "", .Rows(0).Item("City"))
                State = IIf(IsDBNull(.Rows(0).Item("State")), "", .Rows(0).Item("State"))
                Pin = IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin"))
                Phone1 = IIf(IsDBNull(.Rows(0).Item("Phone1")), "", .Rows(0).Item("Phone1"))
                Phone2 = IIf(IsDBNull(.Rows(0).Item("Phone2")), "", .Rows(0).Item("Phone2"))
                Fax = IIf(IsDBNull(.Rows(0).Item("Fax")), "", .Rows(0).Item("Fax"))
                Telex = IIf(IsDBNull(.Rows(0).Item("Telex")), "", .Rows(0).Item("Telex"))
                Telegraph = IIf(IsDBNull(.Rows(0).Item("Telegraph")), "", .Rows(0).Item("Telegraph"))
                Email = IIf(IsDBNull(.Rows(0).Item("Email")), "", .Rows(0).Item("Email"))
                AlphaCode = IIf(IsDBNull(.Rows(0).Item("AlphaCode")), "", .Rows(0).Item("AlphaCode"))
                ' Numeric nulls become 0, and the IIf result is converted implicitly to the
                ' property type. For example, a null CityCode becomes the Short 0, and a stored
                ' value above 32,767 would overflow the Short.
                CityCode = IIf(IsDBNull(.Rows(0).Item("CityCode")), 0, .Rows(0).Item("CityCode"))
                RBIClgCode = IIf(IsDBNull(.Rows(0).Item("RBIClgCode")), 0, .Rows(0).Item("RBIClgCode"))
                RBICode = IIf(IsDBNull(.Rows(0).Item("RBICode")), 0, .Rows(0).Item("RBICode"))
                ' Decimal limit columns keep their stored value. For example, 1500.50 stays
                ' 1500.50 as a Decimal. A null becomes 0, and FillRs writes that back as null.
                DDIssueBankLimit = IIf(IsDBNull(.Rows(0).Item("DDIssueBankLimit")), 0, .Rows(0).Item("DDIssueBankLimit"))
                ChargesPatternNo = IIf(IsDBNull(.Rows(0).Item("ChargesPatternNo")), 0, .Rows(0).Item("ChargesPatternNo"))
                GlAcNo = IIf(IsDBNull(.Rows(0).Item("GLAcNo")), 0, .Rows(0).Item("GLAcNo"))
                DDPrint = IIf(IsDBNull(.Rows(0).Item("DDPrint")), 0, .Rows(0).Item("DDPrint"))
                PrtName = IIf(IsDBNull(.Rows(0).Item("PrtName")), "", .Rows(0).Item("PrtName"))
                AdviceAlpha = IIf(IsDBNull(.Rows(0).Item("AdviceAlpha")), "", .Rows(0).Item("AdviceAlpha"))
                AdviceNo = IIf(IsDBNull(.Rows(0).Item("AdviceNo")), "", .Rows(0).Item("AdviceNo"))
                ' Both IIf branches give the cell's own value, so a null date stays DBNull in the
                ' Object property instead of becoming 0.
                LastAdviceDate = IIf(IsDBNull(.Rows(0).Item("LastAdviceDate")), DBNull.Value, .Rows(0).Item("LastAdviceDate"))
                MinBal = IIf(IsDBNull(.Rows(0).Item("MinBal")), 0, .Rows(0).Item("MinBal"))
                LimitOnSingleDDIssue = IIf(IsDBNull(.Rows(0).Item("LimitOnSingleDDIssue")), 0, .Rows(0).Item("LimitOnSingleDDIssue"))
                LimitOnSingleDDPay = IIf(IsDBNull(.Rows(0).Item("LimitOnSingleDDPay")), 0, .Rows(0).Item("LimitOnSingleDDPay"))
                OutwardBillsYN = IIf(IsDBNull(.Rows(0).Item("OutwardBillsYN")), 0, .Rows(0).Item("OutwardBillsYN"))
                InwardBillsYN = IIf(IsDBNull(.Rows(0).Item("InwardBillsYN")), 0, .Rows(0).Item("InwardBillsYN"))
                TTIssueYN = IIf(IsDBNull(.Rows(0).Item("TTIssueYN")), 0, .Rows(0).Item("TTIssueYN"))
                TTPayYN = IIf(IsDBNull(.Rows(0).Item("TTPayYN")), 0, .Rows(0).Item("TTPayYN"))
                LimitOnSingleTTIssue = IIf(IsDBNull(.Rows(0).Item("LimitOnSingleTTIssue")), 0, .Rows(0).Item("LimitOnSingleTTIssue"))
                LimitOnSingleTTPay = IIf(IsDBNull(.Rows(0).Item("LimitOnSingleTTPay")), 0, .Rows(0).Item("LimitOnSingleTTPay"))
                TTChargesPattern = IIf(IsDBNull(.Rows(0).Item("TTChargesPattern")), 0, .Rows(0).Item("TTChargesPattern"))
                CommRecPLAc = IIf(IsDBNull(.Rows(0).Item("CommRecPLAc")), 0, .Rows(0).Item("CommRecPLAc"))
                CommPayPLAc = IIf(IsDBNull(.Rows(0).Item("CommPayPLAc")), 0, .Rows(0).Item("CommPayPLAc"))
                ExchangeRecPLAc = IIf(IsDBNull(.Rows(0).Item("ExchangeRecPLAc")), 0, .Rows(0).Item("ExchangeRecPLAc"))
                ExchangePayPLAc = IIf(IsDBNull(.Rows(0).Item("ExchangePayPLAc")), 0, .Rows(0).Item("ExchangePayPLAc"))
                PanToCashAmount = IIf(IsDBNull(.Rows(0).Item("PanToCashAmount")), 0, .Rows(0).Item("PanToCashAmount"))
                ProtectionNoYN = IIf(IsDBNull(.Rows(0).Item("ProtectionNoYN")), 0, .Rows(0).Item("ProtectionNoYN"))
                BrwiseLimitChkYN = IIf(IsDBNull(.Rows(0).Item("BrwiseLimitChkYN")), 0, .Rows(0).Item("BrwiseLimitChkYN"))
                ' Reads the column as "status" in lower case, while FillRs writes "Status".
                Status = IIf(IsDBNull(.Rows(0).Item("status")), 0, .Rows(0).Item("status"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                ' Goes through GetDateForDB instead of an IsDBNull check, so whatever that helper
                ' returns for a null cell ends up in the Object property.
                AuthorisationDate = GetDateForDB(.Rows(0).Item("AuthorisationDate"))
                OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                DDPrintFile = IIf(IsDBNull(.Rows(0).Item("DDPrintFile")), 0, .Rows(0).Item("DDPrintFile"))
                DDAsciiFile = IIf(IsDBNull(.Rows(0).Item("DDAsciiFile")), 0, .Rows(0).Item("DDAsciiFile"))

                ' A null becomes 0, which the IsNodal setter converts into the Byte field.
                IsNodal = IIf(IsDBNull(.Rows(0).Item("IsNodal")), 0, .Rows(0).Item("IsNodal"))


                ' The account number is read as Double. A null gives 0, which FillRs writes back
                ' as null.
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                PayableAtPar = IIf(IsDBNull(.Rows(0).Item("PayableAtPar")), 0, .Rows(0).Item("PayableAtPar"))
                InstrumentAlpha = IIf(IsDBNull(.Rows(0).Item("InstrumentAlpha")), "", .Rows(0).Item("InstrumentAlpha"))
                InstrumentNo = IIf(IsDBNull(.Rows(0).Item("InstrumentNo")), "", .Rows(0).Item("InstrumentNo"))
                DDBCPrintReq = IIf(IsDBNull(.Rows(0).Item("DDBCPrintReq")), 0, .Rows(0).Item("DDBCPrintReq"))

                ' A null becomes 0 here, but FillRs writes 0 back as 0, not as null.
                ApexBankCode = IIf(IsDBNull(.Rows(0).Item("ApexBankCode")), 0, .Rows(0).Item("ApexBankCode")) '0004409

                ' Same as ApexBankCode: a null reads as 0 and is saved as 0.
                IsMas = IIf(IsDBNull(.Rows(0).Item("IsMas")), 0, .Rows(0).Item("IsMas"))
            End With
        Catch ex As Exception
            ' Any failure, such as a missing column or a value that cannot be converted, is
            ' rethrown through LANVOVEXError with the method name and gModuleName.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into Rows(0) of rsMain, reversing FillProperties. An empty string or 0
    ''' becomes DBNull, so a real zero cannot be saved in those columns. For example, MinBal 0 is
    ''' stored as null and MinBal 250 is stored as 250. The row must already exist, which
    ''' InsertUpdateRecord arranges in insert mode.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Each string is tested against "" before the write. An empty Name is stored as
                ' null, so reading it back gives "" again.
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0).Item("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
                .Rows(0).Item("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
                .Rows(0).Item("Address3") = IIf(Address3 = "", DBNull.Value, Address3)
                .Rows(0).Item("City") = IIf(City = "", DBNull.Value, City)
                .Rows(0).Item("State") = IIf(State = "", DBNull.Value, State)
                .Rows(0).Item("Pin") = IIf(Pin = "", DBNull.Value, Pin)
                .Rows(0).Item("Phone1") = IIf(Phone1 = "", DBNull.Value, Phone1)
                .Rows(0).Item("Phone2") = IIf(Phone2 = "", DBNull.Value, Phone2)
                .Rows(0).Item("Fax") = IIf(Fax = "", DBNull.Value, Fax)
                .Rows(0).Item("Telex") = IIf(Telex = "", DBNull.Value, Telex)
                .Rows(0).Item("Telegraph") = IIf(Telegraph = "", DBNull.Value, Telegraph)
                .Rows(0).Item("Email") = IIf(Email = "", DBNull.Value, Email)
                .Rows(0).Item("AlphaCode") = IIf(AlphaCode = "", DBNull.Value, AlphaCode)
                ' Each numeric field is compared with 0. IIf evaluates both branches, but only the
                ' chosen one is stored, and the typed value goes straight into the cell.
                .Rows(0).Item("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
                .Rows(0).Item("RBIClgCode") = IIf(RBIClgCode = 0, DBNull.Value, RBIClgCode)
                .Rows(0).Item("RBICode") = IIf(RBICode = 0, DBNull.Value, RBICode)
                .Rows(0).Item("DDIssueBankLimit") = IIf(DDIssueBankLimit = 0, DBNull.Value, DDIssueBankLimit)
                .Rows(0).Item("ChargesPatternNo") = IIf(ChargesPatternNo = 0, DBNull.Value, ChargesPatternNo)
                .Rows(0).Item("GLAcNo") = IIf(GlAcNo = 0, DBNull.Value, GlAcNo)
                .Rows(0).Item("DDPrint") = IIf(DDPrint = 0, DBNull.Value, DDPrint)
                .Rows(0).Item("PrtName") = IIf(PrtName = "", DBNull.Value, PrtName)
                .Rows(0).Item("AdviceAlpha") = IIf(AdviceAlpha = "", DBNull.Value, AdviceAlpha)
                .Rows(0).Item("AdviceNo") = IIf(AdviceNo = "", DBNull.Value, AdviceNo)
                ' Dates are not tested against 0 or "". They pass through GetDateForDB, whose
                ' result is stored as is.
                .Rows(0).Item("LastAdviceDate") = GetDateForDB(LastAdviceDate)
                .Rows(0).Item("MinBal") = IIf(MinBal = 0, DBNull.Value, MinBal)
                .Rows(0).Item("LimitOnSingleDDIssue") = IIf(LimitOnSingleDDIssue = 0, DBNull.Value, LimitOnSingleDDIssue)
                .Rows(0).Item("LimitOnSingleDDPay") = IIf(LimitOnSingleDDPay = 0, DBNull.Value, LimitOnSingleDDPay)
                .Rows(0).Item("OutwardBillsYN") = IIf(OutwardBillsYN = 0, DBNull.Value, OutwardBillsYN)
                .Rows(0).Item("InwardBillsYN") = IIf(InwardBillsYN = 0, DBNull.Value, InwardBillsYN)
                .Rows(0).Item("TTIssueYN") = IIf(TTIssueYN = 0, DBNull.Value, TTIssueYN)
                .Rows(0).Item("TTPayYN") = IIf(TTPayYN = 0, DBNull.Value, TTPayYN)
                .Rows(0).Item("LimitOnSingleTTIssue") = IIf(LimitOnSingleTTIssue = 0, DBNull.Value, LimitOnSingleTTIssue)
                .Rows(0).Item("LimitOnSingleTTPay") = IIf(LimitOnSingleTTPay = 0, DBNull.Value, LimitOnSingleTTPay)
                .Rows(0).Item("TTChargesPattern") = IIf(TTChargesPattern = 0, DBNull.Value, TTChargesPattern)
                .Rows(0).Item("CommRecPLAc") = IIf(CommRecPLAc = 0, DBNull.Value, CommRecPLAc)
                .Rows(0).Item("CommPayPLAc") = IIf(CommPayPLAc = 0, DBNull.Value, CommPayPLAc)
                .Rows(0).Item("ExchangeRecPLAc") = IIf(ExchangeRecPLAc = 0, DBNull.Value, ExchangeRecPLAc)
                .Rows(0).Item("ExchangePayPLAc") = IIf(ExchangePayPLAc = 0, DBNull.Value, ExchangePayPLAc)
                .Rows(0).Item("PanToCashAmount") = IIf(PanToCashAmount = 0, DBNull.Value, PanToCashAmount)
                .Rows(0).Item("ProtectionNoYN") = IIf(ProtectionNoYN = 0, DBNull.Value, ProtectionNoYN)
                .Rows(0).Item("BrwiseLimitChkYN") = IIf(BrwiseLimitChkYN = 0, DBNull.Value, BrwiseLimitChkYN)
                ' A Status of 0 is stored as null, so only nonzero StatusEnum values reach the
                ' column.
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                ' Authorised 0 is stored as null. PassReject always sets 1 before saving.
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                ' Uses the same date conversion as LastAdviceDate, so a DBNull or a working date
                ' from PassReject is handled by GetDateForDB.
                .Rows(0).Item("AuthorisationDate") = GetDateForDB(AuthorisationDate)
                .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                .Rows(0).Item("DDPrintFile") = IIf(DDPrintFile = "", DBNull.Value, DDPrintFile)
                .Rows(0).Item("DDAsciiFile") = IIf(DDAsciiFile = "", DBNull.Value, DDAsciiFile)
                ' IsNodal is an Object, so the comparison with 0 is late bound under Option Strict
                ' Off.
                .Rows(0).Item("IsNodal") = IIf(IsNodal = 0, DBNull.Value, IsNodal)

                .Rows(0).Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Rows(0).Item("PayableAtPar") = IIf(PayableAtPar = 0, DBNull.Value, PayableAtPar)
                .Rows(0).Item("InstrumentAlpha") = IIf(InstrumentAlpha = "", DBNull.Value, InstrumentAlpha)
                .Rows(0).Item("InstrumentNo") = IIf(InstrumentNo = "", DBNull.Value, InstrumentNo)
                .Rows(0).Item("DDBCPrintReq") = IIf(DDBCPrintReq = 0, DBNull.Value, DDBCPrintReq)
                ' Written without the zero-to-null mapping, so these two columns always get a
                ' value, 0 included.
                .Rows(0).Item("ApexBankCode") = ApexBankCode
                .Rows(0).Item("IsMas") = IsMas
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads by bank code alone by calling the two-argument overload with AcNo set to 0.
    ''' </summary>
    Public Function GetRecord(ByVal PrimKey As Short) As Boolean
        Try
            Return GetRecord(PrimKey, 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. Otherwise the result stays
    ''' at its default of False and the properties are left unchanged, but rsMain is still replaced
    ''' by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal PrimKey As Short, ByVal AcNo As Long) As Boolean
        Dim Ob As dConstituentBank
        Try
            Ob = New dConstituentBank
            ' The data layer receives the bank code, the account number and an empty string as its
            ' third argument. The returned table becomes the shared rsMain.
            rsMain = Ob.GetRecord(PrimKey, AcNo, "")
            If rsMain.Rows.Count <> 0 Then
                ' Properties are filled only when a row exists, which protects FillProperties from
                ' reading Rows(0) of an empty table.
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            Ob = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through dConstituentBank and returns its result. In update mode
    ''' it writes over Rows(0) of whatever table rsMain already holds, so a prior GetRecord decides
    ''' which stored row is changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim Ob As dConstituentBank
        Dim Ret As Boolean
        Try
            Ob = New dConstituentBank
            ' When nothing has been loaded yet, the record for mvarBankCode is fetched so that
            ' rsMain gets the data layer's table. The properties keep the values the caller set.
            ' mvarBankCode is narrowed to Short for this call, and a code above 32,767 throws
            ' OverflowException.
            If rsMain Is Nothing Then
                rsMain = Ob.GetRecord(mvarBankCode)
            End If
            ' NewDataMode clears the rows held and appends a blank row, so the appended row is the
            ' Rows(0) that FillRs fills. In OldDataMode the table must already hold a row, or
            ' FillRs fails on Rows(0).
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                Dim R As DataRow
                R = rsMain.NewRow
                rsMain.Rows.Add(R)
            End If
            ' Runs after the row setup above, so Rows(0) is either the loaded row or the freshly
            ' added blank one.
            FillRs()
            ' The whole table is passed to the data layer, whose Boolean result becomes the return
            ' value.
            Ret = Ob.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = Ret
            Ob = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects one bank record for supervisor pnSpr. Returns True only when the
    ''' record is found and the save succeeds. A pntPassReject value that is neither Pass nor Reject
    ''' saves nothing and returns False.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pnBankCode As Short, ByVal pntPassReject As EnumClass.TransactionPassRejectEnum) As Boolean
        'Pass or Reject Transaction
        Dim CurrDate As Object
        Try
            ' The authorisation date is the head office working date from gWorkingDateOfHO, not
            ' the system clock.
            CurrDate = gWorkingDateOfHO
            PassReject = False
            ' Loading first fills rsMain with the stored row, so the Update save below changes
            ' that same row and leaves its key columns as loaded.
            If GetRecord(pnBankCode) Then
                ' These four assignments apply to both outcomes. Reject then overwrites only
                ' Status, so a rejected record still carries Authorised 1, the supervisor and the
                ' date.
                Authorised = 1
                Supervisor = pnSpr
                AuthorisationDate = CurrDate
                Status = StatusEnum.Authorised
                If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                        PassReject = True
                    End If
                ElseIf pntPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                    ' Replaces the Authorised status set above. For example, a Reject call saves
                    ' Status as StatusEnum.Rejected, with Supervisor set to pnSpr.
                    Status = StatusEnum.Rejected
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                        PassReject = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list for the given selection option unchanged. It does not touch
    ''' rsMain or the properties.
    ''' </summary>
    Public Function GetList(ByVal SelectionCriteria As EnumClass.myListOptions) As DataTable
        Dim Ob As dConstituentBank
        Try
            Ob = New dConstituentBank
            GetList = Ob.GetList(SelectionCriteria)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            Ob = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads by GL account number instead of bank code. Like GetRecord, it replaces rsMain even
    ''' when no row is found and returns True only when one is.
    ''' </summary>
    Public Function GetRecordByGlAcNo(ByVal GlAcNo As Double) As Boolean
        Dim Ob As dConstituentBank
        Try
            Ob = New dConstituentBank
            ' The empty string is passed as the second argument, the same way GetRecord passes one
            ' as its third.
            rsMain = Ob.GetRecordByGlAcNo(GlAcNo, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByGlAcNo = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByGlAcNo", gModuleName)
        Finally
            Ob = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the next number from the data layer. Errors here are tagged "AutoNo" rather than the
    ''' method's own name.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Dim Ob As dConstituentBank
        Try
            Ob = New dConstituentBank
            GetAutoNo = Ob.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            Ob = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes mMAS to the data layer and returns its table as is, without touching rsMain or the
    ''' properties.
    ''' </summary>
    Public Function GetListByConstBankListForMAS_AIMAS(ByVal mMAS As Short) As DataTable
        Dim Ob As dConstituentBank
        Try
            Ob = New dConstituentBank
            GetListByConstBankListForMAS_AIMAS = Ob.GetListByConstBankListForMAS_AIMAS(mMAS)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByConstBankListForMAS_AIMAS", gModuleName)
        Finally
            Ob = Nothing
        End Try
    End Function
End Class
