' Holds one credit limit of a borrowal account and carries it between its properties and a
' DataTable row supplied by the CBSData.dLimit data layer. It checks a limit against the branch
' working date, the customer credit line and the customer security line, and drives saving,
' supervisor pass and reject. A save runs InsertUpdateRecord, which recomputes stock and drawing
' power and logs changes, then FillRs, the dLimit save, the security and insurance details and the
' credit line bookkeeping. Pass and Reject reload the stored record with GetRecord before they
' update credit lines, security rows and the limit row. The private rsMain table is the shared
' state: GetRecord fills it, FillRs writes into its first row, and RecordChanges and
' UpdateLimitOldValuesByRejection compare against it or restore into it, so it must hold the
' stored record before those run. Messages for the user collect in ErrorStr, each ending in a
' pipe, while exceptions are wrapped with LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Public Class bLimit
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLimit"

    ''' <summary>
    ''' Backing fields for the properties below. Each date is held as Object so it can carry either
    ''' a date or DBNull.Value straight from the data row; FillRs writes most of them back
    ''' unchanged, and the validations use IsDateNull to tell an empty date.
    ''' </summary>
    Dim mvarBranchCode As Integer
    Dim mvarAcno As Double
    Dim mvarLimitNumber As Short
    Dim mvarFileCode As Integer
    Dim mvarNature As Short
    Dim mvarSecurityCode As Short
    Dim mvarAmount As Decimal
    Dim mvarSanctionDate As Object
    Dim mvarEffectiveDate As Object
    Dim mvarRenewalDate As Object
    Dim mvarMarginPerc As Double
    Dim mvarStockValue As Decimal
    Dim mvarDrawingPower As Decimal
    Dim mvarDPEffectiveDate As Object
    Dim mvarDocumentType As Short
    Dim mvarDocumentValue As Decimal
    Dim mvarStampAmount As Decimal
    Dim mvarDocumentDate As Object
    Dim mvarDocEffectiveDate As Object
    Dim mvarDocRenewalDate As Object
    Dim mvarDocDetails As String
    Dim mvarStatus As Short
    Dim mvarOperator As Integer
    Dim mvarSupervisor As Integer
    Dim mvarAuthorised As Short
    Dim mvarCreatedOn As Object
    Dim mvarModifiedOn As Object
    Dim mvarFlag As Integer
    ''' <summary>
    ''' Set only by foundInPool and exposed read-only through CurrentLmtNo. It is reset to 0 on each
    ''' call and stays 0 when the account is busy; otherwise it becomes the next limit number the
    ''' data layer reports for the account.
    ''' </summary>
    Dim mvarCurrentLmtNo As Short
    Dim mvarNodeID As Short

    ''' <summary>
    ''' Stock and inspection schedule values. StockFreq is the number of days that
    ''' GenerateStockSchedule adds between due dates when a limit is passed, and a value of 0 turns
    ''' the schedule off.
    ''' </summary>
    Dim mvarStockEffectiveDate As Object
    Dim mvarStockRenewalDate As Object
    Dim mvarStockFreq As Short
    Dim mvarInspFreq As Short

    Dim mvarInspBy As String
    Dim mvarInspDate As Object
    Dim mvarInspRenewalDate As Object

    ''' <summary>
    ''' Link to the customer credit line, plus classification codes that are checked against that
    ''' line's ranges. AgainstSecurityLine picks the processing path: with 0 the limit's own
    ''' security and insurance details are saved, passed and rejected, and with 1 the customer
    ''' security line is checked and updated instead.
    ''' </summary>
    Dim mvarCustCreditLineNo As Integer
    Dim mvarPurposeID As Short
    Dim mvarSchemeID As Short
    Dim mvarIndustryID As Short
    Dim mvarAgainstSecurityLine As Short

    ''' <summary>
    ''' Working totals written by CalculateDP_StockBeforeInsert and then copied into StockValue and
    ''' DrawingPower; they are reset at the start of each calculation.
    ''' </summary>
    Dim crTotalDp As Decimal
    Dim crTotalStock As Decimal

    ''' <summary>
    ''' Customer number used to find the customer credit line. InsertUpdateRecord derives it from
    ''' the account only when it is 0, while Pass and Reject always derive it again.
    ''' </summary>
    Public CustNo As Integer
    Private mvarIsChargesReg As Short
    Private mvarRegistrationDate As Object
    Private mvarReceiptRef As String
    Private mvarAuthorityNature As String
    ''' <summary>
    ''' One change-history batch number per object. RecordChanges draws it from the running numbers
    ''' the first time it runs, so every change this object logs, across repeated saves, lands in
    ''' the same batch.
    ''' </summary>
    Private iCorrectionBatchID As Integer
    Public strFlashShareCapitalFallMsg As String
    ''' <summary>
    ''' Security details of the limit. CalculateDP_StockBeforeInsert reads from it, GetRecordAll and
    ''' NewLimitInitialise create it, and InsertUpdateRecord replaces it before saving the details.
    ''' </summary>
    Public MySecDtlsColl As bSecurityDetailsColl

    ''' <summary>
    ''' Collects messages for the user, each ending in a pipe. Some paths replace the text and
    ''' others append to it, so callers should read it right after the call that failed.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Headroom left on the security nature of SecurityCode, set by foundInPool only when that
    ''' record is found.
    ''' </summary>
    Public MaxSecurityAmtToBeAlloted As Decimal

    ''' <summary>
    ''' Frozen amount for the loaded limit at the branch working date, refreshed by each successful
    ''' GetRecord.
    ''' </summary>
    Public FrozenLimit As Decimal
    ''' <summary>
    ''' Display texts refreshed by GetRecord and isValidGeneral only when the matching code is
    ''' positive, so a zero code leaves the earlier text in place.
    ''' </summary>
    Public CreditLineTitle As String
    Public SecurtiyNatureDesc As String
    Public LimitNatureDesc As String
    Public PurposeDesc As String
    Public SchemeDesc As String
    Public IndustryDesc As String
    ''' <summary>
    ''' When this equals AcAddEditEnum.AuthorisationMode, a save writes Authorised 2 and logs its
    ''' changes, and the validations subtract the stored amount so that only an increase is checked.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
    ''' <summary>
    ''' Operator value recorded on each change-history entry written by RecordChanges.
    ''' </summary>
    Public CorrectionOpr As Integer

    ''' <summary>
    ''' Change batch that Pass and Reject work on for a correction. It must be set before either is
    ''' called with Correction_Pass.
    ''' </summary>
    Public BatchIdForPassReject As Integer

    ''' <summary>
    ''' Stored amount of the limit being edited. isValidCustomerCreditLine and
    ''' isValidCustSecLineAmount reset it to 0 and load it only in authorisation mode.
    ''' </summary>
    Private crOldLmtAmount As Decimal
    ''' <summary>
    ''' Row buffer for the current limit. Its first row is read by FillProperties, written by FillRs
    ''' and by Pass and Reject, and compared against by RecordChanges.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; on insert it is the row just added to rsMain.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' When True, a new limit keeps the Authorised value set by the caller instead of being forced
    ''' to 1, which changes the credit line figure that the insert updates.
    ''' </summary>
    Public NewLimitFromOthModule As Boolean

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property LimitNumber() As Short
        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal Value As Short)
            mvarLimitNumber = Value
        End Set
    End Property
    Public Property FileCode() As Integer
        Get
            FileCode = mvarFileCode
        End Get
        Set(ByVal Value As Integer)
            mvarFileCode = Value
        End Set
    End Property
    Public Property Nature() As Short
        Get
            Nature = mvarNature
        End Get
        Set(ByVal Value As Short)
            mvarNature = Value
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
    Public Property SanctionDate() As Object
        Get
            SanctionDate = mvarSanctionDate
        End Get
        Set(ByVal Value As Object)
            mvarSanctionDate = Value
        End Set
    End Property
    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property
    Public Property RenewalDate() As Object
        Get
            RenewalDate = mvarRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarRenewalDate = Value
        End Set
    End Property
    Public Property StockValue() As Decimal
        Get
            StockValue = mvarStockValue
        End Get
        Set(ByVal Value As Decimal)
            mvarStockValue = Value
        End Set
    End Property
    Public Property DrawingPower() As Decimal
        Get
            DrawingPower = mvarDrawingPower
        End Get
        Set(ByVal Value As Decimal)
            mvarDrawingPower = Value
        End Set
    End Property
    Public Property DPEffectiveDate() As Object
        Get
            DPEffectiveDate = mvarDPEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarDPEffectiveDate = Value
        End Set
    End Property
    Public Property DocumentType() As Short
        Get
            DocumentType = mvarDocumentType
        End Get
        Set(ByVal Value As Short)
            mvarDocumentType = Value
        End Set
    End Property
    Public Property DocumentValue() As Decimal
        Get
            DocumentValue = mvarDocumentValue
        End Get
        Set(ByVal Value As Decimal)
            mvarDocumentValue = Value
        End Set
    End Property
    Public Property StampAmount() As Decimal
        Get
            StampAmount = mvarStampAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarStampAmount = Value
        End Set
    End Property
    Public Property DocumentDate() As Object
        Get
            DocumentDate = mvarDocumentDate
        End Get
        Set(ByVal Value As Object)
            mvarDocumentDate = Value
        End Set
    End Property
    Public Property DocRenewalDate() As Object
        Get
            DocRenewalDate = mvarDocRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarDocRenewalDate = Value
        End Set
    End Property
    Public Property DocEffectiveDate() As Object
        Get
            DocEffectiveDate = mvarDocEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarDocEffectiveDate = Value
        End Set
    End Property
    Public Property DocDetails() As String
        Get
            DocDetails = mvarDocDetails
        End Get
        Set(ByVal Value As String)
            mvarDocDetails = Value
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
    ''' <summary>
    ''' Maps to the Operator column in FillProperties and FillRs, and is copied onto security,
    ''' insurance and stock rows as their operator.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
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
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property
    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Object)
            mvarModifiedOn = Value
        End Set
    End Property
    Public Property Flag() As Integer
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Integer)
            mvarFlag = Value
        End Set
    End Property

    Public ReadOnly Property CurrentLmtNo() As Short
        Get
            CurrentLmtNo = mvarCurrentLmtNo
        End Get
    End Property
    Public Property SecurityCode() As Short
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityCode = Value
        End Set
    End Property
    Public Property NodeID() As Short
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Short)
            mvarNodeID = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in the Margin column and used as a percentage, so 25 removes a quarter of the stock
    ''' value when drawing power is derived.
    ''' </summary>
    Public Property MarginPercentage() As Double
        Get
            MarginPercentage = mvarMarginPerc
        End Get
        Set(ByVal Value As Double)
            mvarMarginPerc = Value
        End Set
    End Property
    Public Property InspFreq() As Short
        Get
            InspFreq = mvarInspFreq
        End Get
        Set(ByVal Value As Short)
            mvarInspFreq = Value
        End Set
    End Property
    Public Property InspBy() As String
        Get
            InspBy = mvarInspBy
        End Get
        Set(ByVal Value As String)
            mvarInspBy = Value
        End Set
    End Property
    Public Property InspDate() As Object
        Get
            InspDate = mvarInspDate
        End Get
        Set(ByVal Value As Object)
            mvarInspDate = Value
        End Set
    End Property
    Public Property InspRenewalDate() As Object
        Get
            InspRenewalDate = mvarInspRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarInspRenewalDate = Value
        End Set
    End Property
    Public Property StockFreq() As Short
        Get
            StockFreq = mvarStockFreq
        End Get
        Set(ByVal Value As Short)
            mvarStockFreq = Value
        End Set
    End Property
    Public Property StockEffectiveDate() As Object
        Get
            StockEffectiveDate = mvarStockEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarStockEffectiveDate = Value
        End Set
    End Property
    Public Property StockRenewalDate() As Object
        Get
            StockRenewalDate = mvarStockRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarStockRenewalDate = Value
        End Set
    End Property
    Public Property PurposeId() As Short
        Get
            PurposeId = mvarPurposeID
        End Get
        Set(ByVal Value As Short)
            mvarPurposeID = Value
        End Set
    End Property
    Public Property SchemeID() As Short
        Get
            SchemeID = mvarSchemeID
        End Get
        Set(ByVal Value As Short)
            mvarSchemeID = Value
        End Set
    End Property
    Public Property IndustryID() As Short
        Get
            IndustryID = mvarIndustryID
        End Get
        Set(ByVal Value As Short)
            mvarIndustryID = Value
        End Set
    End Property
    Public Property CustCreditLineNo() As Integer
        Get
            CustCreditLineNo = mvarCustCreditLineNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustCreditLineNo = Value
        End Set
    End Property
    Public Property AgainstSecurityLine() As Short
        Get
            AgainstSecurityLine = mvarAgainstSecurityLine
        End Get
        Set(ByVal Value As Short)
            mvarAgainstSecurityLine = Value
        End Set
    End Property
    Public Property IsChargesReg() As Short
        Get
            IsChargesReg = mvarIsChargesReg
        End Get
        Set(ByVal value As Short)
            mvarIsChargesReg = value
        End Set
    End Property
    Public Property RegistrationDate() As Object
        Get
            RegistrationDate = mvarRegistrationDate
        End Get
        Set(ByVal value As Object)
            mvarRegistrationDate = value
        End Set
    End Property
    Public Property ReceiptRef() As String
        Get
            ReceiptRef = mvarReceiptRef
        End Get
        Set(ByVal value As String)
            mvarReceiptRef = value
        End Set
    End Property

    Public Property AuthorityNature() As String
        Get
            AuthorityNature = mvarAuthorityNature
        End Get
        Set(ByVal value As String)
            mvarAuthorityNature = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the first row of rsMain into the properties; the caller must make sure a row exists,
    ''' as GetRecord does by checking Rows.Count first.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' A null numeric column becomes 0 here, and FillRs turns 0 back into DBNull for the id
            ' and code columns, so null and zero map onto each other in both directions.
            BranchCode = CInt(IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode")))
            Acno = CDbl(IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno")))
            LimitNumber = CShort(IIf(IsDBNull(rsMain.Rows(0)("LimitNumber")), 0, rsMain.Rows(0)("LimitNumber")))
            FileCode = CInt(IIf(IsDBNull(rsMain.Rows(0)("FileCode")), 0, rsMain.Rows(0)("FileCode")))
            Nature = CShort(IIf(IsDBNull(rsMain.Rows(0)("Nature")), 0, rsMain.Rows(0)("Nature")))
            SecurityCode = CShort(IIf(IsDBNull(rsMain.Rows(0)("SecurityCode")), 0, rsMain.Rows(0)("SecurityCode")))
            Amount = CDec(IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount")))
            ' Null dates stay DBNull.Value rather than becoming a default date, which is what
            ' IsDateNull and the IsDBNull guards in RecordChanges test for.
            SanctionDate = IIf(IsDBNull(rsMain.Rows(0)("SanctionDate")), DBNull.Value, rsMain.Rows(0)("SanctionDate"))
            EffectiveDate = IIf(IsDBNull(rsMain.Rows(0)("EffectiveDate")), DBNull.Value, rsMain.Rows(0)("EffectiveDate"))
            RenewalDate = IIf(IsDBNull(rsMain.Rows(0)("RenewalDate")), DBNull.Value, rsMain.Rows(0)("RenewalDate"))
            MarginPercentage = CDbl(IIf(IsDBNull(rsMain.Rows(0)("Margin")), 0, rsMain.Rows(0)("Margin")))
            StockValue = CDec(IIf(IsDBNull(rsMain.Rows(0)("StockValue")), 0, rsMain.Rows(0)("StockValue")))
            DrawingPower = CDec(IIf(IsDBNull(rsMain.Rows(0)("DrawingPower")), 0, rsMain.Rows(0)("DrawingPower")))
            DPEffectiveDate = IIf(IsDBNull(rsMain.Rows(0)("DPEffectiveDate")), DBNull.Value, rsMain.Rows(0)("DPEffectiveDate"))
            DocumentType = CShort(IIf(IsDBNull(rsMain.Rows(0)("DocumentType")), 0, rsMain.Rows(0)("DocumentType")))
            DocumentValue = CDec(IIf(IsDBNull(rsMain.Rows(0)("DocumentValue")), 0, rsMain.Rows(0)("DocumentValue")))
            StampAmount = CDec(IIf(IsDBNull(rsMain.Rows(0)("StampAmount")), 0, rsMain.Rows(0)("StampAmount")))
            DocumentDate = IIf(IsDBNull(rsMain.Rows(0)("DocumentDate")), DBNull.Value, rsMain.Rows(0)("DocumentDate"))
            DocEffectiveDate = IIf(IsDBNull(rsMain.Rows(0)("DocEffectiveDate")), DBNull.Value, rsMain.Rows(0)("DocEffectiveDate"))
            DocRenewalDate = IIf(IsDBNull(rsMain.Rows(0)("DocRenewalDate")), DBNull.Value, rsMain.Rows(0)("DocRenewalDate"))
            ' Null text columns become empty strings, and FillRs turns an empty string back into
            ' DBNull.
            DocDetails = IIf(IsDBNull(rsMain.Rows(0)("DocDetails")), "", rsMain.Rows(0)("DocDetails"))
            Status = CShort(IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status")))
            Operator_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator")))
            Supervisor = CInt(IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor")))
            Authorised = CShort(IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised")))
            CreatedOn = IIf(IsDBNull(rsMain.Rows(0)("CreatedOn")), DBNull.Value, rsMain.Rows(0)("CreatedOn"))
            ModifiedOn = IIf(IsDBNull(rsMain.Rows(0)("ModifiedOn")), DBNull.Value, rsMain.Rows(0)("ModifiedOn"))
            Flag = CInt(IIf(IsDBNull(rsMain.Rows(0)("Flag")), 0, rsMain.Rows(0)("Flag")))
            ' These date columns, like RegistrationDate below, are copied without a null test, so
            ' a null column still arrives as DBNull.Value; FillRs also accepts Nothing or an empty
            ' string for them.
            StockEffectiveDate = rsMain.Rows(0)("StockEffectiveDate")
            StockRenewalDate = rsMain.Rows(0)("StockRenewalDate")
            StockFreq = CShort(IIf(IsDBNull(rsMain.Rows(0)("StockFreq")), 0, rsMain.Rows(0)("StockFreq")))
            InspFreq = CShort(IIf(IsDBNull(rsMain.Rows(0)("InspFreq")), 0, rsMain.Rows(0)("InspFreq")))
            InspBy = IIf(IsDBNull(rsMain.Rows(0)("InspBy")), "", rsMain.Rows(0)("InspBy"))
            InspDate = rsMain.Rows(0)("InspDate")
            InspRenewalDate = rsMain.Rows(0)("InspRenewalDate")
            CustCreditLineNo = CInt(IIf(IsDBNull(rsMain.Rows(0)("CustCreditLineNo")), 0, rsMain.Rows(0)("CustCreditLineNo")))
            PurposeId = CShort(IIf(IsDBNull(rsMain.Rows(0)("PurposeId")), 0, rsMain.Rows(0)("PurposeId")))
            SchemeID = CShort(IIf(IsDBNull(rsMain.Rows(0)("SchemeId")), 0, rsMain.Rows(0)("SchemeId")))
            IndustryID = CShort(IIf(IsDBNull(rsMain.Rows(0)("IndustryId")), 0, rsMain.Rows(0)("IndustryId")))
            AgainstSecurityLine = CShort(IIf(IsDBNull(rsMain.Rows(0)("AgainstSecurityLine")), 0, rsMain.Rows(0)("AgainstSecurityLine")))
            IsChargesReg = CShort(IIf(IsDBNull(rsMain.Rows(0)("IsChargesReg")), 0, rsMain.Rows(0)("IsChargesReg")))
            RegistrationDate = rsMain.Rows(0)("RegistrationDate")
            ReceiptRef = CStr(IIf(IsDBNull(rsMain.Rows(0)("ReceiptRef")), "", rsMain.Rows(0)("ReceiptRef")))
            AuthorityNature = CStr(IIf(IsDBNull(rsMain.Rows(0)("AuthorityNature")), "", rsMain.Rows(0)("AuthorityNature")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the properties into the first row of rsMain, which must already hold a row:
    ''' InsertUpdateRecord either adds a new row or reloads the stored one before calling this.
    ''' Columns not named here keep whatever the row already held.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' Zero ids, codes and document figures are stored as DBNull, the reverse of
            ' FillProperties. Amount, Status, Authorised, the frequencies and the classification
            ' codes are written even when they are zero.
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("FileCode") = IIf(FileCode = 0, DBNull.Value, FileCode)
            dr("Nature") = IIf(Nature = 0, DBNull.Value, Nature)
            dr("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
            dr("Amount") = IIf(Amount = 0, 0, Amount)
            dr("SanctionDate") = SanctionDate
            dr("EffectiveDate") = EffectiveDate
            dr("RenewalDate") = RenewalDate
            ' Margin, StockValue and DrawingPower are written as they stand; on insert and update,
            ' InsertUpdateRecord may have recomputed the last two just before this call.
            dr("Margin") = MarginPercentage
            dr("StockValue") = StockValue
            dr("DrawingPower") = DrawingPower
            dr("DPEffectiveDate") = DPEffectiveDate
            dr("DocumentType") = IIf(DocumentType = 0, DBNull.Value, DocumentType)
            dr("DocumentValue") = IIf(DocumentValue = 0, DBNull.Value, DocumentValue)
            dr("StampAmount") = IIf(StampAmount = 0, DBNull.Value, StampAmount)
            dr("DocumentDate") = DocumentDate
            dr("DocEffectiveDate") = DocEffectiveDate
            dr("DocRenewalDate") = DocRenewalDate
            dr("DocDetails") = IIf(DocDetails = "", DBNull.Value, DocDetails)
            dr("Status") = Status
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Authorised") = Authorised
            ' CreatedOn and ModifiedOn are read through their fields, and an unset (Nothing) value
            ' is stored as DBNull.
            dr("CreatedOn") = IIf(IsNothing(mvarCreatedOn), DBNull.Value, mvarCreatedOn)
            dr("ModifiedOn") = IIf(IsNothing(mvarModifiedOn), DBNull.Value, mvarModifiedOn)
            dr("Flag") = IIf(Flag = 0, DBNull.Value, Flag)
            ' The property itself is set to DBNull as well as the column, so reading
            ' StockEffectiveDate after a save returns DBNull instead of Nothing or an empty
            ' string. The inspection dates below follow the same rule.
            If IsNothing(StockEffectiveDate) Or StockEffectiveDate = "" Then StockEffectiveDate = DBNull.Value
            dr("StockEffectiveDate") = StockEffectiveDate
            If IsNothing(StockRenewalDate) Or StockRenewalDate = "" Then StockRenewalDate = DBNull.Value
            dr("StockRenewalDate") = StockRenewalDate
            dr("StockFreq") = StockFreq
            dr("InspFreq") = InspFreq
            dr("InspBy") = IIf(InspBy = "", DBNull.Value, InspBy)
            If IsNothing(InspDate) Or InspDate = "" Then InspDate = DBNull.Value
            dr("InspDate") = InspDate
            If IsNothing(InspRenewalDate) Or InspRenewalDate = "" Then InspRenewalDate = DBNull.Value
            dr("InspRenewalDate") = InspRenewalDate
            dr("CustCreditLineNo") = CustCreditLineNo
            dr("PurposeId") = PurposeId
            dr("SchemeId") = SchemeID
            dr("IndustryId") = IndustryID
            dr("AgainstSecurityLine") = AgainstSecurityLine
            dr("IsChargesReg") = IsChargesReg
            dr("RegistrationDate") = IIf(IsNothing(RegistrationDate), DBNull.Value, RegistrationDate)
            dr("ReceiptRef") = IIf(ReceiptRef = "", DBNull.Value, ReceiptRef)
            dr("AuthorityNature") = IIf(AuthorityNature = "", DBNull.Value, AuthorityNature)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Pass-through to the data layer. pFieldName defaults to LimitListForEnum.NotSet and is
    ''' forwarded unchanged.
    ''' </summary>
    Public Function GetList(ByRef Acno As Double, Optional ByRef pFieldName As LimitListForEnum = LimitListForEnum.NotSet) As DataTable
        Dim oDlimit As CBSData.dLimit
        Try
            oDlimit = New CBSData.dLimit
            GetList = oDlimit.GetList(Acno, pFieldName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            oDlimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Picks the data-layer overload by whether ForDate holds a date. An omitted or null date calls
    ''' the two-argument form, so the date used is whatever that overload applies.
    ''' </summary>
    Public Function GetLimitDetailsList(ByRef Acno As Double, ByRef BranchID As Integer, Optional ByRef ForDate As Object = Nothing) As String
        Dim oDlimit As CBSData.dLimit
        Try
            oDlimit = New CBSData.dLimit
            Dim rtnString As String = ""
            If IsDateNull(ForDate) Then
                rtnString = oDlimit.GetLimitDetailsList(Acno, BranchID)
            Else
                rtnString = oDlimit.GetLimitDetailsList(Acno, BranchID, ForDate)
            End If
            GetLimitDetailsList = rtnString
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetLimitdetailsList", g_modName)
        Finally
            oDlimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads one limit into rsMain and the properties, and returns True only when a row is found.
    ''' With no row it returns False, leaves the properties as they were, and puts the not-found
    ''' message in ErrorStr with a trailing pipe.
    ''' </summary>
    Public Function GetRecord(ByVal Acno As Double, ByVal LimitNo As Short) As Boolean
        Dim oDlimit As CBSData.dLimit
        Try
            oDlimit = New CBSData.dLimit
            rsMain = oDlimit.GetRecord(Acno, LimitNo)
            If rsMain.Rows.Count <> 0 Then
                ' FillProperties must run before the lookups below, because GetFrozenLimit uses
                ' the loaded BranchCode to get its working date and each description uses the
                ' loaded code.
                FillProperties()
                GetRecord = True
                FrozenLimit = GetFrozenLimit(Acno, LimitNo)
                ' Each description is refreshed only for a positive code. The numeric first
                ' argument selects the statistics set used with that code, and isValidGeneral uses
                ' the same pairings.
                If PurposeId > 0 Then PurposeDesc = FillStatisticsDescr(18, PurposeId)
                If SchemeID > 0 Then SchemeDesc = FillStatisticsDescr(iEnumClass.spStatictics.Scheme, SchemeID)
                If IndustryID > 0 Then IndustryDesc = FillStatisticsDescr(15, IndustryID)
                If Nature > 0 Then LimitNatureDesc = FillStatisticsDescr(39, Nature)
                If SecurityCode > 0 Then SecurtiyNatureDesc = FillStatisticsDescr(38, SecurityCode)
                If CustCreditLineNo > 0 Then
                    ' The title is found through the loaded account and credit line number, and
                    ' the credit line's bank line supplies it; if any lookup misses, the result is
                    ' an empty string.
                    CreditLineTitle = GetBankCrTitle(Me.Acno, CustCreditLineNo)
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0955") & "|"    'Record not found !!
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            oDlimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties as a new limit or over the stored one, then saves the limit's own
    ''' security and insurance details and updates the customer credit line. It does not validate,
    ''' so callers run IsValid first. The result combines the limit save and the security-detail
    ''' save; the credit line and pool updates don't change it, though a pool failure fills
    ''' ErrorStr.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim oDlimit As CBSData.dLimit
        Dim Done As Boolean
        Dim workingDate As Object
        Try
            oDlimit = New CBSData.dLimit

            ' ErrorStr is cleared here, so messages left by an earlier IsValid call are gone once
            ' a save starts.
            ErrorStr = ""
            If CustNo = 0 Then
                CustNo = gCustomerID(Acno)
            End If
            ' A Nothing rsMain is replaced so the steps below have a table to work with; on insert
            ' it is replaced again through GetRecord.
            If rsMain Is Nothing Then rsMain = New DataTable
            ' The branch working date stamps CreatedOn on insert and ModifiedOn on update, so
            ' BranchCode must be set before saving.
            workingDate = FetchWorkingDate(BranchCode)
            If UpdateMode = DataUpdateEnum.Insert Then

                ' Looking up limit number 0 loads rsMain with the table's columns; the new row is
                ' then added to that table and filled by FillRs.
                GetRecord(Acno, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' Limits added here are saved with Authorised 1. When NewLimitFromOthModule is
                ' True, the caller's Authorised value is kept, and that value later decides
                ' whether the credit line's shadow amount or its used amount goes up.
                If NewLimitFromOthModule = False Then  'Only for Addition of new limit from other modules 
                    Authorised = 1
                End If
                CreatedOn = workingDate

                ' For a limit on the security line, or a security code that IsCleanSecurity
                ' reports as clean, the stock value is the limit amount and drawing power is that
                ' amount less the margin. Amount 100000 with MarginPercentage 25 gives StockValue
                ' 100000 and DrawingPower 75000. The stock dates follow the limit's effective and
                ' renewal dates. Other new limits keep whatever stock figures the caller set.
                If AgainstSecurityLine = LimitProcessAgainst.Securityline Or IsCleanSecurity(SecurityCode) Then
                    StockValue = Amount
                    DrawingPower = (StockValue - (StockValue * MarginPercentage / 100))
                    StockEffectiveDate = EffectiveDate
                    StockRenewalDate = RenewalDate
                End If
                ModifiedOn = DBNull.Value
            Else
                ' In authorisation mode the record is saved with Authorised 2, and its differences
                ' from the stored record are logged further down.
                If AddEdit = AcAddEditEnum.AuthorisationMode Then
                    Authorised = 2
                End If

                ' With AgainstSecurityLine 0, stock and drawing power are recomputed from the
                ' details in MySecDtlsColl, which must already be set. If there are no details,
                ' the old figures stay and ErrorStr gets a message, but the save still goes on.
                If AgainstSecurityLine = 0 Then
                    CalculateDP_StockBeforeInsert()
                Else
                    ' Otherwise the same formula as for a new security-line limit applies, so an
                    ' edited amount also resets stock value, drawing power and stock dates.
                    StockValue = Amount
                    DrawingPower = (StockValue - (StockValue * MarginPercentage / 100))
                    StockEffectiveDate = EffectiveDate
                    StockRenewalDate = RenewalDate
                End If

                ' rsMain is reloaded from the stored record only after the new figures are
                ' computed and before RecordChanges, which compares this stored row with the
                ' edited properties; FillRs then overwrites the same row.
                rsMain = oDlimit.GetRecord(Acno, LimitNumber)
                ModifiedOn = workingDate
                If AddEdit = AcAddEditEnum.AuthorisationMode Then
                    RecordChanges()
                End If
            End If

            FillRs()

            ' The limit row must save before any security detail is written. On failure the method
            ' jumps to the end and returns False, with a save message in ErrorStr.
            Done = oDlimit.InsertUpdateRecord(rsMain)
            If Done = True Then
                'Add Security Details



                If Not (MySecDtlsColl Is Nothing) Then MySecDtlsColl = Nothing
                ' A new collection is used, so AddSecurityDetails loads the details again through
                ' GetRecords for the current Acno and LimitNumber. On insert, LimitNumber is still
                ' the caller's value at this point; the saved number is read back only further
                ' down.
                MySecDtlsColl = New bSecurityDetailsColl
                If Me.AgainstSecurityLine = 0 Then
                    'Only in case of limit has been added against sec mentioned in limit screen; Shouldn't be added from Cust Sec Line
                    Done = AddSecurityDetails()
                    If Done = True Then
                        MySecDtlsColl = Nothing
                        ' The pool is set up only after every detail has saved. If InitialisePool
                        ' fails, only ErrorStr is set and the result stays True.
                        If oDlimit.InitialisePool(Acno, NodeID) = False Then
                            ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0956")  '" Unable to initialise the pool"
                        End If
                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0957") '"Unable to add note for this limit while adding limit"
                GoTo LineError
            End If
            ' Credit line bookkeeping runs only after a successful insert. With Authorised 1, the
            ' amount goes into the credit line's ShadowUsedAmt, which
            ' UpdateCustomerCreditLine_PassRejEntry takes out again on pass or reject. With
            ' Authorised 0, it goes straight into UsedAmount. Any other Authorised value touches
            ' neither, and the results of both calls are not checked.
            If Done = True And UpdateMode = DataUpdateEnum.Insert Then
                ' Reads the limit number from the saved row, so callers see the number that the
                ' stored row carries.
                LimitNumber = CShort(rsMain.Rows(0)("LimitNumber"))
                If Authorised = 1 Then
                    'Note:In case of Authorisation==0 updation of the UsedAmount (RsCustomerCreditLine) should be done only at
                    'passing of the (Previously rejected due to insufficient drawing power) limit.
                    UpdateCustomerCrLineShadowValue(CustNo, CustCreditLineNo, Me.Amount)
                End If

                If Authorised = 0 Then
                    UpdateCustCrLine_AuthoEntry(CustNo, CustCreditLineNo, Me.Amount)
                End If

            End If
' Reached directly after a failed limit save, which skips the security and credit line steps.
LineError:
            InsertUpdateRecord = Done

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            oDlimit = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Loads a limit together with its security details. With blnForUpdate, it first refuses a
    ''' frozen limit or an account found in the pool, returning False with a message in ErrorStr.
    ''' NodeID must be set by the caller, because both the pool check and the details' DummyNodeId
    ''' use it.
    ''' </summary>
    Public Function GetRecordAll(ByVal pAcNo As Double, ByVal pLimitNo As Short, ByVal blnForUpdate As Boolean, ByVal IsDummy As Boolean) As Boolean

        Dim odLimit As CBSData.dLimit
        Dim bolBool As Boolean
        Try

            odLimit = New CBSData.dLimit
            GetRecordAll = True
            If blnForUpdate = True Then
                'For Updating limit record
                If isLimitAlreadyFreezed(pAcNo, pLimitNo) = True Then
                    GetRecordAll = False
                    ' The frozen-limit message is appended to ErrorStr rather than replacing it,
                    ' so earlier text is kept.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0958") & "|"  '"Limit already freezed|"
                    Exit Function
                End If
                'Check for customer account
                If foundInPool(pAcNo, NodeID) = True Then
                    GetRecordAll = False
                    Exit Function
                End If
            End If

            bolBool = GetRecord(pAcNo, pLimitNo)
            If bolBool = False Then
                GetRecordAll = False
                Exit Function
            End If

            odLimit = Nothing
            ' MySecDtlsColl is replaced rather than reused, and gets NodeID as its dummy node
            ' before loading; blnForUpdate and IsDummy are passed on to its GetRecords.
            MySecDtlsColl = New bSecurityDetailsColl
            MySecDtlsColl.DummyNodeId = NodeID
            MySecDtlsColl.GetRecords(pAcNo, pLimitNo, blnForUpdate, IsDummy)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordALL", g_modName)
        Finally
            odLimit = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Writes each security detail of the limit and, when the security code needs insurance, each
    ''' detail's insurance master and slab rows. Rows with Status 1 are inserted with Authorised 1,
    ''' rows with Status 2 are authorised with Authorised 2, and rows with any other status are
    ''' stamped but not saved. It stops at the first failure and returns False with a message in
    ''' ErrorStr, and any rows already written stay written.
    ''' </summary>
    Private Function AddSecurityDetails() As Boolean

        Dim mySecurityDetails As bSecurityDetails
        Dim SecDtlSr As Short
        Dim SlabSerial As Short
        Dim indSlabNo As Short
        Dim mInsuranceSlabDtls As bInsuranceSlabDtl
        Dim mySecurityDetailsColl As bSecurityDetailsColl
        Dim mIsInsuranceReq As Boolean
        Try

            AddSecurityDetails = True

            ErrorStr = ""

            ' InsReqd is asked once, for the limit's security code, so every detail of this limit
            ' takes the same insurance path.
            If InsReqd(Me.SecurityCode) = True Then mIsInsuranceReq = True

            mySecurityDetailsColl = MySecDtlsColl
            ' Loads the details for the current Acno and LimitNumber. An empty result is an error,
            ' because a limit on its own securities needs at least one detail.
            mySecurityDetailsColl.GetRecords(Me.Acno, Me.LimitNumber, False, False)

            If mySecurityDetailsColl.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0959") '"No Details of the security provided against the limit."
                AddSecurityDetails = False
                Exit Function
            End If

            ' The collection is indexed from 1 to Count. Each item gets the limit's branch,
            ' account, limit number and operator before saving, so the details match the saved
            ' limit.
            For SecDtlSr = 1 To mySecurityDetailsColl.Count
                mySecurityDetailsColl.Item(SecDtlSr).BranchCode = Me.BranchCode
                mySecurityDetailsColl.Item(SecDtlSr).Acno = Me.Acno
                mySecurityDetailsColl.Item(SecDtlSr).LimitNo = Me.LimitNumber
                ' The serial number is kept to load this security's insurance master below, and
                ' mySecurityDetails keeps the item so its SerialNo can go onto the insurance and
                ' slab rows.
                SlabSerial = mySecurityDetailsColl.Item(SecDtlSr).SerialNo
                mySecurityDetails = mySecurityDetailsColl.Item(SecDtlSr)
                mySecurityDetailsColl.Item(SecDtlSr).Operator_Renamed = Me.Operator_Renamed
                If mySecurityDetailsColl.Item(SecDtlSr).Status = 1 Then
                    'newly added row to be passed and inserted
                    mySecurityDetailsColl.Item(SecDtlSr).Authorised = 1
                    ' On failure, the item's own ErrorStr comes first, followed by the general
                    ' message, each ending in a pipe.
                    If mySecurityDetailsColl.Item(SecDtlSr).InsertUpdateRecord(DataUpdateEnum.Insert, False) = False Then
                        'note:Supervisor will be same as that present in limit
                        Me.ErrorStr = mySecurityDetailsColl.Item(SecDtlSr).ErrorStr & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0960") & "|"   '"Error adding security record|"
                        AddSecurityDetails = False
                        Exit Function
                    End If

                ElseIf mySecurityDetailsColl.Item(SecDtlSr).Status = 2 Then
                    mySecurityDetailsColl.Item(SecDtlSr).Authorised = 2
                    If mySecurityDetailsColl.Item(SecDtlSr).InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, False) = False Then
                        'note:Supervisor will be same as that present in limit
                        Me.ErrorStr = mySecurityDetailsColl.Item(SecDtlSr).ErrorStr & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0961") & "|"  '"Error Authorising security record|"
                        AddSecurityDetails = False
                        Exit Function
                    End If
                End If


                If mIsInsuranceReq = True Then

                    ' The one MyInsuranceMst object is reloaded for each security serial through
                    ' GetRecordAll, so values left from the previous security are replaced before
                    ' the master is stamped and saved.
                    mySecurityDetailsColl.MyInsuranceMst.GetRecordAll(Me.Acno, Me.LimitNumber, SlabSerial, True, True)
                    mySecurityDetailsColl.MyInsuranceMst.Acno = Me.Acno
                    mySecurityDetailsColl.MyInsuranceMst.BranchCode = Me.BranchCode
                    mySecurityDetailsColl.MyInsuranceMst.LimitNumber = Me.LimitNumber
                    mySecurityDetailsColl.MyInsuranceMst.SecuritySrNo = mySecurityDetails.SerialNo
                    mySecurityDetailsColl.MyInsuranceMst.Operator_Renamed = Me.Operator_Renamed
                    ' Same status rule as for the details: 1 inserts, 2 authorises, and any other
                    ' value skips the save.
                    If mySecurityDetailsColl.MyInsuranceMst.Status = 1 Then
                        If mySecurityDetailsColl.MyInsuranceMst.InsertUpdateRecord(DataUpdateEnum.Insert, False) = False Then
                            ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0962") '"Error adding insurance record"
                            AddSecurityDetails = False
                            Exit Function
                        End If
                    ElseIf mySecurityDetailsColl.MyInsuranceMst.Status = 2 Then
                        If mySecurityDetailsColl.MyInsuranceMst.InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, False) = False Then
                            ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0963") '"Error Authorising insurance record"
                            AddSecurityDetails = False
                            Exit Function
                        End If
                    End If

                    With mySecurityDetailsColl.MyInsuranceMst.MyInsSlabDtlColl
                        ' A security that needs insurance must carry at least one slab row, so
                        ' having none is an error.
                        If .Count = 0 Then
                            ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0964") '"No Insurance slab details provided"
                            AddSecurityDetails = False
                            Exit Function
                        End If


                        'Insurance slab details
                        For indSlabNo = 1 To .Count
                            .Item(indSlabNo).BranchCode = Me.BranchCode
                            .Item(indSlabNo).Acno = Me.Acno
                            .Item(indSlabNo).LimitNumber = Me.LimitNumber
                            .Item(indSlabNo).SecuritySrNo = mySecurityDetails.SerialNo

                            ' Slab rows use Flag instead of Status: 1 inserts, 2 authorises, and
                            ' other values are left unsaved.
                            If .Item(indSlabNo).Flag = 1 Then
                                If .Item(indSlabNo).InsertUpdateRecord(DataUpdateEnum.Insert, False) = False Then
                                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0965") '"Error adding insurance slab details"
                                    AddSecurityDetails = False
                                    Exit Function
                                End If
                            ElseIf .Item(indSlabNo).Flag = 2 Then
                                If .Item(indSlabNo).InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, False) = False Then
                                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0966") '"Error authorising insurance slab details"
                                    AddSecurityDetails = False
                                    Exit Function
                                End If

                            End If



                        Next indSlabNo
                    End With

                End If      'End If insurance required


            Next

            mySecurityDetailsColl = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddSecurityDetails", g_modName)
        Finally
            mySecurityDetails = Nothing
            mInsuranceSlabDtls = Nothing
        End Try

    End Function
    Public Function MarkSetCompleteAfterInsert()

    End Function
    ''' <summary>
    ''' CalculateDP_StockBeforeInsert reads MySecDtlsColl during an update save, so it has to be
    ''' created here or by GetRecordAll before InsertUpdateRecord runs.
    ''' </summary>
    Public Function NewLimitInitialise()
        MySecDtlsColl = New bSecurityDetailsColl
    End Function
    ''' <summary>
    ''' Looks up the security code in the statistics set that the code pairs with 38, the same one
    ''' IsCleanSecurity uses. It returns True only when InsuranceReqd is 1, and a missing statistics
    ''' record gives False.
    ''' </summary>
    Private Function InsReqd(ByRef SecurityCode As Short) As Boolean
        '   This function finds out if Insurance for a security is required or not

        Dim bStat As bStatistics
        Try
            bStat = New bStatistics
            InsReqd = False

            If bStat.GetRecord(38, SecurityCode) = False Then
                GoTo ExitProc
            End If

            If bStat.InsuranceReqd = 1 Then InsReqd = True

ExitProc:
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsReqd", g_modName)
        Finally
            bStat = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True means the data layer reports a conflict, so the security cannot be attached to a limit
    ''' of this nature, and ErrorStr holds that message. False clears ErrorStr.
    ''' </summary>
    Public Function checkLimitSec_Nature(ByVal Acno As Double, ByVal LimitNature As Short, _
                ByVal SecNature As Short) As Boolean

        Dim oDLimit As CBSData.dLimit
        Try
            oDLimit = New CBSData.dLimit

            checkLimitSec_Nature = False
            ErrorStr = ""
            If oDLimit.checkLimitSec_Nature(Acno, LimitNature, SecNature) = True Then
                checkLimitSec_Nature = True
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0967")   '"Cannot attach this security to this limit"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "checkLimitSec_Nature", g_modName)
        Finally
            oDLimit = Nothing
        End Try
    End Function

    Public Function foundInPool(ByVal Acno As Double, ByVal iDummyNode As Short) As Boolean
        '   During marking of a limit as set complete, this procedure checks and sends true if another user is working on the
        '   same account, in such a case marking and modification are not allowed.
        Dim oDLimit As CBSData.dLimit
        Try
            ' mvarCurrentLmtNo is reset first, so it stays 0 when the account is busy and becomes
            ' the next limit number only when the account is free.
            mvarCurrentLmtNo = 0
            oDLimit = New CBSData.dLimit

            If oDLimit.foundInPool(Acno, iDummyNode) = True Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0968")   '"Limit is being updated by another user."
                foundInPool = True
                Exit Function
            End If
            mvarCurrentLmtNo = oDLimit.GetNextLimitNo(Acno)

            ' The headroom is the security nature's Amount less its UsedAmount, for the object's
            ' SecurityCode property and not for any argument. If the record isn't found,
            ' MaxSecurityAmtToBeAlloted keeps its earlier value. Example: Amount 500000 and
            ' UsedAmount 350000 give 150000.
            Dim oSecurityNature As New bSecurityNature
            If oSecurityNature.GetRecord(Me.SecurityCode) = True Then
                Me.MaxSecurityAmtToBeAlloted = oSecurityNature.Amount - oSecurityNature.UsedAmount
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "foundInPool", g_modName)
        Finally
            oDLimit = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Derives stock and drawing power from the limit's security details: the details' TotalValue
    ''' figures are added up, the margin is taken off, and drawing power is capped at the limit
    ''' amount.
    ''' </summary>
    Private Function CalculateDP_StockBeforeInsert() As Boolean

        Dim TotalPrice As Decimal
        Dim I As Short
        Try
            crTotalStock = 0
            crTotalDp = 0
            Dim colDtls As bSecurityDetailsColl = MySecDtlsColl
            ' Reloads the details into MySecDtlsColl for the current Acno and LimitNumber. With
            ' none, it returns False and leaves StockValue and DrawingPower unchanged.
            colDtls.GetRecords(Acno, LimitNumber, False, False)
            If colDtls.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0959") '"No Details of the security provided against the limit."
                CalculateDP_StockBeforeInsert = False
                Exit Function
            End If

            For I = 1 To colDtls.Count
                ' Val reads only the leading number in the value, so text that isn't numeric
                ' counts as 0.
                TotalPrice = Val(colDtls.Item(I).TotalValue)
                crTotalStock = crTotalStock + TotalPrice
            Next
            'Deduct Margin from crTotalStock
            If Me.MarginPercentage > 0 Then
                crTotalStock = crTotalStock - (crTotalStock * Me.MarginPercentage / 100)
            End If

            crTotalDp = crTotalStock
            ' With Amount 80000, drawing power is capped at 80000 while StockValue stays 90000;
            ' with Amount 120000, both are 90000.
            If crTotalStock > Amount Then crTotalDp = Amount
CalculationDone:
            CalculateDP_StockBeforeInsert = True
            StockValue = crTotalStock
            DrawingPower = crTotalDp
            colDtls = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateDP_StockBeforeInsert", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Runs every check without stopping at the first failure, so ErrorStr collects all the
    ''' messages. The security-line amount check runs only when AgainstSecurityLine is 1.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ErrorStr = ""
            IsValid = True
            If Not isValidGeneral() Then IsValid = False
            If Not isValidCustomerCreditLine() Then IsValid = False
            If Me.AgainstSecurityLine = 1 Then
                If Not isValidCustSecLineAmount() Then IsValid = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function
    Private Function isValidGeneral() As Boolean
        '   Validations for fields on the general tab

        Dim wDate As Object
        Try
            wDate = DBNull.Value
            isValidGeneral = True
            ' A zero branch replaces ErrorStr and returns at once, because the date checks need
            ' the branch working date. A negative branch code skips the working-date fetch, so
            ' wDate stays DBNull and the checks against it are skipped.
            If BranchCode = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0969") & "|" '"Branch not mentioned |"
                isValidGeneral = False
                Exit Function
            ElseIf BranchCode > 0 Then
                wDate = FetchWorkingDate(BranchCode)
                If IsDateNull(wDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0221") & "|"      '"Working date not present|"
                    isValidGeneral = False
                End If
            End If

            If Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0970") & "|"   '"Limit amount not mentioned |"
                isValidGeneral = False
            End If

            If IsDateNull(SanctionDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0971") & "|"    '"SanctionDate not mentioned|"
                isValidGeneral = False
            End If

            If IsDateNull(EffectiveDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0972") & "|" '"Effective date not mentioned|"
                isValidGeneral = False
            End If

            ' Each order check runs only when both of its dates are present, so a missing date
            ' produces just its not-mentioned message. A date equal to the working date passes.
            If Not IsDateNull(EffectiveDate) And Not IsDateNull(wDate) Then
                If CDate(EffectiveDate) > CDate(wDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0973") & "|"    '"Effective date should not be more than working date|"
                    isValidGeneral = False
                End If
            End If

            If IsDateNull(RenewalDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0974") & "|"   '"Renewal date not mentioned|"
                isValidGeneral = False
            End If

            If Not IsDateNull(RenewalDate) And Not IsDateNull(EffectiveDate) Then
                If CDate(RenewalDate) < CDate(EffectiveDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0975") & "|"      '"Renewal date should be more than effective date|"
                    isValidGeneral = False
                End If
            End If

            If IsDateNull(DocEffectiveDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0976") & "|"   '"Document Effective date not mentioned|"
                isValidGeneral = False
            End If

            If Not IsDateNull(DocEffectiveDate) And Not IsDateNull(wDate) Then
                If CDate(DocEffectiveDate) > CDate(wDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0977") & "|"    '"Doc Eff. date should not be more than working date|"
                    isValidGeneral = False
                End If
            End If



            If IsDateNull(DocRenewalDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0978") & "|" '"Document Renewal date not mentioned|"
                isValidGeneral = False
            End If

            If Not IsDateNull(DocRenewalDate) And Not IsDateNull(DocEffectiveDate) Then
                ' Equal document effective and renewal dates pass; only a renewal date before the
                ' effective date fails.
                If CDate(DocEffectiveDate) > CDate(DocRenewalDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0979") & "|" '"Document Renewal date should not be less than document effective date|"
                    isValidGeneral = False
                End If
            End If

            ' The document renewal date is also compared with the limit's own effective date, and
            ' equal dates pass.
            If Not IsDateNull(mvarDocRenewalDate) And Not IsDateNull(mvarEffectiveDate) Then
                If CDate(mvarDocRenewalDate) < CDate(mvarEffectiveDate) Then
                    isValidGeneral = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0980") & "|" '"Document renewal date shouldn't be less than the effective date|"
                End If
            End If

            ' The description lookups at the end refresh the display texts and do not affect the
            ' result.
            If Me.PurposeId > 0 Then
                PurposeDesc = FillStatisticsDescr(18, Me.PurposeId)
            End If

            If Me.SchemeID > 0 Then
                SchemeDesc = FillStatisticsDescr(iEnumClass.spStatictics.Scheme, Me.SchemeID)
            End If

            If Me.IndustryID > 0 Then
                IndustryDesc = FillStatisticsDescr(15, Me.IndustryID)
            End If

            If Me.Nature > 0 Then
                LimitNatureDesc = FillStatisticsDescr(39, Me.Nature)
            End If

            If Me.SecurityCode > 0 Then
                SecurtiyNatureDesc = FillStatisticsDescr(38, Me.SecurityCode)
            End If

            If Me.CustCreditLineNo > 0 Then
                Me.CreditLineTitle = GetBankCrTitle(Me.Acno, Me.CustCreditLineNo)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidGeneral", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Applies a supervisor's pass to a limit. The record is loaded first because the stock
    ''' schedule, the credit line update and the security step all use its loaded properties. The
    ''' returned value is False when any step, or the final limit save, fails.
    ''' </summary>
    Public Function Pass(ByRef AuthoId As AuthoIDEnum, ByVal iBranchId As Integer, ByVal dblAcNo As Double, _
                        ByVal iLmtNo As Short, ByVal iSpr As Integer) As Boolean

        ' The data-layer objects for the limit, security details, insurance master and change
        ' history are used directly here, rather than through their business objects.
        Dim oD As CBSData.dLimit
        Dim oDInsuranceMaster As CBSData.dInsuranceMaster
        Dim oDSecurityDetails As CBSData.dSecurityDetails
        Dim oDChangeHistory As CBSData.dChangeHistory
        Dim iNodeId As Integer
        Try
            oD = New CBSData.dLimit
            oDSecurityDetails = New CBSData.dSecurityDetails
            oDInsuranceMaster = New CBSData.dInsuranceMaster
            oDChangeHistory = New CBSData.dChangeHistory
            ' The node id is read from the object before GetRecord and used at the end to clear
            ' the dummy tables. GetRecord does not load NodeID, so the caller must set it.
            iNodeId = Me.NodeID
            CustNo = gCustomerID(dblAcNo)
            ' In-memory edits are discarded here. If no record is found, nothing is updated and
            ' Pass returns False.
            If GetRecord(dblAcNo, iLmtNo) = True Then
                Pass = True
                If AuthoId = AuthoIDEnum.LimitAuthorisation Then
                    ' The stock schedule is generated only for a limit authorisation with a
                    ' positive StockFreq, and its result starts the running Pass value.
                    If Me.StockFreq > 0 Then '(Securities have maintainance charges)
                        Pass = GenerateStockSchedule()
                    End If
                End If
                ' The non-short-circuit And keeps each later update running after an earlier
                ' failure, while still carrying that failure into the result.
                Pass = UpdateCustomerCreditLine_PassRejEntry(AuthoId, TransactionPassRejectEnum.Pass) And Pass
                If Me.AgainstSecurityLine = 1 Then

                    Pass = UpdateCustomerSecurityLine(AuthoId, TransactionPassRejectEnum.Pass) And Pass
                Else
                    If Me.AgainstSecurityLine = 0 Then

                        ' A failure on the security details returns False at once, before the
                        ' limit row is saved and before the dummy tables are cleared. An insurance
                        ' failure only marks Pass as False, and the remaining steps still run.
                        If oDSecurityDetails.Pass(AuthoId, iBranchId, dblAcNo, 0, _
                                                    iLmtNo, iSpr) = False Then
                            Pass = False
                            Exit Function
                        End If

                        If oDInsuranceMaster.Pass(AuthoId, iBranchId, dblAcNo, 0, _
                                                            iLmtNo, iSpr) = False Then
                            Pass = False
                        End If


                    End If

                End If
                ' The loaded row is marked Authorised 0 with the passing supervisor and saved
                ' through dLimit; Reject writes the same two values.
                rsMain.Rows(0)("Authorised") = 0
                rsMain.Rows(0)("Supervisor") = iSpr
                Pass = oD.InsertUpdateRecord(rsMain) And Pass

                ' For a correction pass, the batch in BatchIdForPassReject is closed with this
                ' branch and supervisor, and the result of that call is not checked.
                If AuthoId = AuthoIDEnum.Correction_Pass Then
                    oDChangeHistory.UpdateCorrectionBatch(BatchIdForPassReject, iBranchId, iSpr)
                End If

                oD.DeleteFromDummyTables(dblAcNo, iNodeId)

            End If
            oDInsuranceMaster = Nothing
            oDSecurityDetails = Nothing
            oD = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            oDInsuranceMaster = Nothing
            oDSecurityDetails = Nothing
            oD = Nothing
            oDChangeHistory = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Mirrors Pass for a rejection. For a limit authorisation the row also gets Status 9, which is
    ''' the value MarkLimitAsCloseOnAcClosing writes and isCustCrLineExists leaves out. Security and
    ''' insurance rows are rejected only when AgainstSecurityLine is 0, and a failure on the
    ''' security details returns False at once without saving the limit.
    ''' </summary>
    Public Function Reject(ByRef AuthoId As AuthoIDEnum, ByVal iBranchId As Integer, ByVal Acno As Double, _
                        ByVal iLmtNo As Short, ByVal iSpr As Integer) As Boolean
        'Called from GetRecord function of bToBeApproved

        Dim oD As CBSData.dLimit
        Dim oDInsuranceMaster As CBSData.dInsuranceMaster
        Dim oDSecurityDetails As CBSData.dSecurityDetails
        Dim oDChangeHistory As CBSData.dChangeHistory

        Try
            oD = New CBSData.dLimit
            oDSecurityDetails = New CBSData.dSecurityDetails
            oDInsuranceMaster = New CBSData.dInsuranceMaster
            oDChangeHistory = New CBSData.dChangeHistory
            CustNo = gCustomerID(Acno)
            If Me.GetRecord(Acno, iLmtNo) = True Then
                Reject = True
                If AuthoId = AuthoIDEnum.LimitAuthorisation Then
                    rsMain.Rows(0)("Status") = 9
                End If
                rsMain.Rows(0)("Authorised") = 0
                rsMain.Rows(0)("Supervisor") = iSpr

                If AgainstSecurityLine = 0 Then
                    If oDSecurityDetails.Reject(AuthoId, iBranchId, Acno, iLmtNo, iSpr) = False Then
                        Reject = False
                        Exit Function
                    End If


                    If oDInsuranceMaster.Reject(AuthoId, iBranchId, Acno, iLmtNo, iSpr) = False Then
                        Reject = False
                    End If


                End If


                ' For a correction the limit is not saved directly.
                ' UpdateLimitOldValuesByRejection restores the old values from the change batch
                ' into rsMain, which already carries Authorised 0 and the supervisor, and then
                ' saves it.
                If AuthoId = AuthoIDEnum.Correction_Pass Then
                    Reject = UpdateLimitOldValuesByRejection(BatchIdForPassReject, Acno, iLmtNo, iBranchId) And Reject
                    oDChangeHistory.UpdateCorrectionBatch(BatchIdForPassReject, iBranchId, iSpr)

                Else
                    Reject = oD.InsertUpdateRecord(rsMain) And Reject
                End If
                ' The credit line update runs even when a step above failed, and a failure in
                ' any step makes the returned value False.
                Reject = UpdateCustomerCreditLine_PassRejEntry(AuthoId, TransactionPassRejectEnum.Reject) And Reject

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        Finally
            oDInsuranceMaster = Nothing
            oDSecurityDetails = Nothing
            oD = Nothing
            oDChangeHistory = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the data layer for the same cleanup that Pass runs at its end.
    ''' </summary>
    Public Function DeleteFromDummyTables(ByVal dblAcNo As Double, _
                                                            ByVal iDmyNode As Short) As Boolean
        Dim oDLimit As CBSData.dLimit

        Try

            oDLimit = New CBSData.dLimit
            DeleteFromDummyTables = oDLimit.DeleteFromDummyTables(dblAcNo, iDmyNode)
            oDLimit = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteFromDummyTables", g_modName)
        Finally
            oDLimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks an account for limit entry and returns the holder's name, the customer number,
    ''' whether a usable credit line exists, and the drawing power still available.
    ''' </summary>
    Public Function IsValidBranchAccount(ByVal dblAcNo As Double, ByVal lgBranch As Integer, ByVal IsNewLimit As Boolean, _
            ByRef sRtnAcName As String, ByRef bRtnCustCrLine As Boolean, _
            ByRef crRtnMaxDrPower As Decimal, ByRef lgRtnCustNo As Integer) As Boolean
        '   This function verifies if the account number entered in the Top
        '   corner is of the branch of login and returns the name of the
        '   account holder.

        '   Accept Ac number

        Try

            Dim sAcName As String
            Dim lgCustNo As Integer
            Dim dtWorkDate As Object

            sAcName = ""
            IsValidBranchAccount = True
            ' Order matters here: the output arguments are filled only once the account is a valid
            ' borrowal or cash-credit account of the login branch. On those failures they keep
            ' their incoming values.
            If IsValidAccount(dblAcNo, sAcName, lgCustNo) = False Then
                IsValidBranchAccount = False
                Exit Function
            End If
            If gBranchCode(dblAcNo) <> lgBranch Then
                IsValidBranchAccount = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0981") & "|"         '"Check account number|"
                Exit Function
            End If


            dtWorkDate = FetchWorkingDate(lgBranch)
            sRtnAcName = sAcName
            bRtnCustCrLine = True
            lgRtnCustNo = lgCustNo
            ' For a new limit, a missing or used-up credit line makes the result False, but the
            ' outputs, including the maximum drawing power, are still returned.
            If IsNewLimit = True Then
                If isCustCrLineExists(lgCustNo) = False Then
                    bRtnCustCrLine = False
                    IsValidBranchAccount = False
                End If
            End If
            crRtnMaxDrPower = GetMaxDrawingPowerToBeAlloted(dblAcNo, dtWorkDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidBranchAccount", g_modName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' The working date is fetched with branch 0 rather than BranchCode, so the object's branch
    ''' doesn't need to be set for this query.
    ''' </summary>
    Public Function GetListForQuery(ByVal dAcno As Double) As DataTable
        Dim oDLimit As CBSData.dLimit
        Dim vWorkingDate As Object
        Try
            oDLimit = New CBSData.dLimit
            vWorkingDate = FetchWorkingDate(0)
            GetListForQuery = oDLimit.GetListForQuery(dAcno, vWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForQuery", g_modName)
        Finally
            oDLimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Marks the account's opening process as having reached limits and security. Only the Insert
    ''' mode does anything; any other mode, or an account with no row, returns False.
    ''' </summary>
    Public Function UpdateAccounts(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Dim oDAccounts As CBSData.dAccounts
        Dim rsA As DataTable
        Try

            If UpdateMode = DataUpdateEnum.Insert Then


                oDAccounts = New CBSData.dAccounts
                rsA = oDAccounts.GetRecord(CLng(mvarAcno))
                If rsA.Rows.Count > 0 Then
                    rsA.Rows(0)("LimitSecProcess") = 1
                    rsA.Rows(0)("LastProcess") = AccountOpeningProcessEnum.LimitsAndSecurity
                    UpdateAccounts = oDAccounts.InsertUpdateRecord(rsA)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccounts", g_modName)
        Finally
            oDAccounts = Nothing
            rsA = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Pass-through to the data layer for the inspection transaction list.
    ''' </summary>
    Public Function GetListForInspectionTrn(ByVal dblAcNo As Double) As DataTable
        Dim oDLimit As CBSData.dLimit
        Try

            oDLimit = New CBSData.dLimit
            GetListForInspectionTrn = oDLimit.GetListForInspectionTrn(dblAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForInspectionTrn", g_modName)
        Finally
            oDLimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Takes the limit amount out of the credit line's ShadowUsedAmt on pass or reject, and adds it
    ''' to UsedAmount on pass. It reads the credit line for CustCreditLineNo and CustNo, so both
    ''' must be loaded first. With no credit line row, or an AuthoId outside the two cases below, it
    ''' returns True and changes nothing.
    ''' </summary>
    Private Function UpdateCustomerCreditLine_PassRejEntry(ByVal intOption As AuthoIDEnum, _
                ByVal intPassRej As TransactionPassRejectEnum) As Boolean

        Dim oDCustCreditLines As CBSData.dCustomerCreditLine
        Dim rsCustCreditline As DataTable
        Dim oDChangeHistory As CBSData.dChangeHistory
        Dim rsChangeHistory As DataTable
        Dim rw As DataRow
        Dim Fld1No As Short
        Dim cr1 As Decimal
        Dim FoundStatus As Boolean
        Dim bolDone As Boolean
        Try
            bolDone = True


            oDCustCreditLines = New CBSData.dCustomerCreditLine
            oDChangeHistory = New CBSData.dChangeHistory
            rsCustCreditline = oDCustCreditLines.GetRecord(CustCreditLineNo, CustNo)
            If rsCustCreditline.Rows.Count > 0 Then

                If intOption = AuthoIDEnum.LimitAuthorisation Then

                    ' Example for a limit authorisation with Amount 50000, UsedAmount 200000 and
                    ' ShadowUsedAmt 50000: a pass gives 250000 and 0, while a reject leaves
                    ' UsedAmount at 200000 and sets ShadowUsedAmt to 0. This takes back the shadow
                    ' amount that InsertUpdateRecord adds for a new limit with Authorised 1.
                    If intPassRej = TransactionPassRejectEnum.Pass Then
                        If IsDBNull(rsCustCreditline.Rows(0)("UsedAmount")) = True Then
                            rsCustCreditline.Rows(0)("UsedAmount") = Me.Amount
                        Else
                            rsCustCreditline.Rows(0)("UsedAmount") = IIf(IsDBNull(rsCustCreditline.Rows(0)("UsedAmount")), 0, rsCustCreditline.Rows(0)("UsedAmount")) + Me.Amount

                        End If

                    End If

                    rsCustCreditline.Rows(0)("ShadowUsedAmt") = rsCustCreditline.Rows(0)("ShadowUsedAmt") - Me.Amount
                    bolDone = oDCustCreditLines.InsertUpdateRecord(rsCustCreditline)


                End If
                ' For a correction, the difference is the new Amount less the old amount logged
                ' for the Limit/Amount field in the batch, the same difference that RecordChanges
                ' added to ShadowUsedAmt. Example: old 100000 and new 120000 give 20000, which is
                ' added to UsedAmount on pass and taken off ShadowUsedAmt in both cases. Only the
                ' first matching change row is used, and nothing is saved when none matches.
                If intOption = AuthoIDEnum.Correction_Pass Then

                    rsChangeHistory = oDChangeHistory.GetListByBatchId(Me.BatchIdForPassReject, Me.BranchCode, Me.Acno, Me.LimitNumber, , "")


                    If rsChangeHistory.Rows.Count > 0 Then
                        Fld1No = oDChangeHistory.GetFieldCode("Limit", "Amount")
                        For Each rw In rsChangeHistory.Rows
                            If Fld1No = rw("FieldCode") Then
                                cr1 = Me.Amount - Val(rw("OldValue"))
                                If intPassRej = TransactionPassRejectEnum.Pass Then
                                    rsCustCreditline.Rows(0)("UsedAmount") = rsCustCreditline.Rows(0)("UsedAmount") + cr1

                                End If
                                rsCustCreditline.Rows(0)("ShadowUsedAmt") = rsCustCreditline.Rows(0)("ShadowUsedAmt") - cr1
                                FoundStatus = True
                                Exit For
                            End If
                        Next rw
                    End If
                    If FoundStatus = True Then
                        bolDone = oDCustCreditLines.InsertUpdateRecord(rsCustCreditline)
                    End If
                End If
            End If
            UpdateCustomerCreditLine_PassRejEntry = bolDone


        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerCreditLine_PassRejEntry", g_modName)
        Finally
            rsCustCreditline = Nothing
            rsChangeHistory = Nothing
            oDChangeHistory = Nothing
            oDCustCreditLines = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Spreads the limit amount over the customer's security lines that the data layer lists for
    ''' the working date, filling each line's remaining value in row order, and saves them all
    ''' together. For a correction, only the change in amount from the batch is spread.
    ''' </summary>
    Public Function UpdateCustomerSecurityLine(ByVal intOption As AuthoIDEnum, _
            ByVal intPassRej As TransactionPassRejectEnum) As Boolean
        'This function updates the used amount in the customer security line table

        Dim oDCustSecurityLine As CBSData.dCustomerSecurityLine
        Dim rsCustSecLine As DataTable
        Dim bolDone As Boolean
        Dim cr1 As Decimal
        Dim usedAmt As Decimal
        Dim workingDate As Object
        Dim lSubcust As Integer
        Dim oDChangeHistory As CBSData.dChangeHistory
        Dim rsChangeHistory As DataTable
        Dim rw As DataRow
        Dim Fld1No As Short
        Try
            bolDone = True
            workingDate = FetchWorkingDate(BranchCode)
            oDCustSecurityLine = New CBSData.dCustomerSecurityLine
            lSubcust = gCustomerID(Acno)
            rsCustSecLine = oDCustSecurityLine.GetListForUpdatingFromLimit(lSubcust, workingDate)

            'change history
            oDChangeHistory = New CBSData.dChangeHistory
            ' The batch is read on every call, but its rows are used only for a correction;
            ' usedAmt starts as the full limit amount.
            rsChangeHistory = oDChangeHistory.GetListByBatchId(BatchIdForPassReject, Me.BranchCode, Me.Acno, Me.LimitNumber, , "")
            usedAmt = Me.Amount
            'Get Value
            If intOption = AuthoIDEnum.Correction_Pass Then
                If rsChangeHistory.Rows.Count > 0 Then
                    Fld1No = oDChangeHistory.GetFieldCode("Limit", "Amount")
                    For Each rw In rsChangeHistory.Rows
                        If Fld1No = rw("FieldCode") Then
                            usedAmt = Me.Amount - Val(rw("OldValue"))
                            Exit For
                        End If
                    Next rw
                End If
            End If

            If rsCustSecLine.Rows.Count > 0 Then

                For Each rw In rsCustSecLine.Rows
                    If intOption = AuthoIDEnum.LimitAuthorisation Then

                        ' Example for an authorisation of 50000: a line worth 30000 with 10000
                        ' used has 20000 free, so it is filled to 30000 and 30000 is left. The
                        ' next line, worth 40000 with nothing used, has 40000 free, which is more
                        ' than 30000, so its UsedAmount becomes 30000 and the spreading ends. Any
                        ' amount still left when the lines run out is not placed anywhere.
                        If usedAmt = 0 Then Exit For
                        cr1 = rw("SecurityValue") - IIf(IsDBNull(rw("UsedAmount")), 0, rw("UsedAmount"))

                        If cr1 <= usedAmt Then
                            rw("UsedAmount") = rw("SecurityValue")
                            usedAmt = usedAmt - cr1
                        Else
                            rw("UsedAmount") = IIf(IsDBNull(rw("UsedAmount")), 0, rw("UsedAmount")) + usedAmt
                            usedAmt = 0
                        End If

                    End If
                    ' For a correction, a positive change fills the lines that still have room, in
                    ' the same order. A negative change is applied in full to the first row
                    ' reached, lowering its UsedAmount, and a zero change stops at once.
                    If intOption = AuthoIDEnum.Correction_Pass Then
                        If usedAmt = 0 Then Exit For
                        If usedAmt > 0 Then
                            ' Lines already at their value are skipped. Example: a change of 15000
                            ' against a line worth 50000 with 40000 used fills it to 50000 and
                            ' carries 5000 on to the next line with room.
                            If rw("SecurityValue") > rw("UsedAmount") Then
                                If (rw("UsedAmount") + usedAmt) > rw("SecurityValue") Then
                                    usedAmt = usedAmt - (rw("SecurityValue") - rw("UsedAmount"))
                                    rw("UsedAmount") = rw("SecurityValue")
                                Else
                                    rw("UsedAmount") = rw("UsedAmount") + usedAmt
                                    Exit For
                                End If
                            End If
                        Else
                            rw("UsedAmount") = rw("UsedAmount") + usedAmt
                            Exit For
                        End If
                    End If
                Next
                rw = rsCustSecLine.Rows(0)
                bolDone = oDCustSecurityLine.InsertUpdateRecord(rsCustSecLine)

            End If
            UpdateCustomerSecurityLine = bolDone
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerSecurityLine", g_modName)
        Finally
            oDChangeHistory = Nothing
            rsChangeHistory = Nothing
            rsCustSecLine = Nothing
            oDCustSecurityLine = Nothing
        End Try
    End Function
    Public Function GetDistSecurityListForChgReg(ByVal dblAcNo As Double) As DataTable
        Dim oDLimit As CBSData.dLimit
        Try

            oDLimit = New CBSData.dLimit
            GetDistSecurityListForChgReg = oDLimit.GetDistSecurityLstForChgReg(dblAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistSecurityListForChgReg", g_modName)
        Finally
            oDLimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the frozen amount the data layer reports for the limit at the working date of the
    ''' object's BranchCode, so BranchCode must be loaded first, as GetRecord does.
    ''' </summary>
    Public Function GetFrozenLimit(ByVal dblAcNo As Double, ByVal intLmtNo As Short) As Decimal
        'Finds out if limit is frozen or not
        Dim oDFrozenLmt As CBSData.dFrozenLimit
        Dim vWorkingDate As Object
        Try
            oDFrozenLmt = New CBSData.dFrozenLimit
            vWorkingDate = FetchWorkingDate(BranchCode)
            Return oDFrozenLmt.GetFrozenLimitByAcno_Lmt(dblAcNo, intLmtNo, vWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFrozenLimit", g_modName)
        Finally
            vWorkingDate = Nothing
            oDFrozenLmt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the account's customer number and asks the customer security line for the drawing
    ''' power still available on the given date. With no account row, the customer number passed on
    ''' is 0.
    ''' </summary>
    Public Function GetMaxDrawingPowerToBeAlloted(ByVal dblAcNo As Double, ByVal vWorkingDate As Object) As Decimal
        Dim oBCustSecurityLine As bCustomerSecurityLine
        Dim oDAccount As CBSData.dAccounts
        Dim rsAccount As DataTable
        Dim lgCustNo As Integer
        Try

            oDAccount = New CBSData.dAccounts
            rsAccount = oDAccount.GetRecord(CLng(dblAcNo))
            If rsAccount.Rows.Count > 0 Then
                lgCustNo = CInt(rsAccount.Rows(0)("CustomerNumber"))
            End If


            oBCustSecurityLine = New bCustomerSecurityLine
            Return oBCustSecurityLine.GetAvailableDrawingPower(lgCustNo, vWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxDrawingPowerToBeAlloted", g_modName)
        Finally
            oBCustSecurityLine = Nothing
            oDAccount = Nothing
            rsAccount = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts one stock transaction per due date for the limit, every StockFreq days from the
    ''' branch working date up to the bank's year end. Each copies the limit's current drawing
    ''' power, margin, stock value and dates.
    ''' </summary>
    Private Function GenerateStockSchedule() As Boolean

        Dim dtDueDate As Object
        Dim dtYearDate As Object
        Dim dtWorkingDate As Object
        Dim oBStockTrans As bStockTransaction
        Dim myBankParameters As bBankParameters

        Try

            dtYearDate = DBNull.Value

            GenerateStockSchedule = True
            oBStockTrans = New bStockTransaction
            myBankParameters = New bBankParameters

            ' If no bank parameters record is found, the year end stays DBNull, and the CDate
            ' conversion in the loop test then raises an error, which the handler rethrows.
            If myBankParameters.GetRecord = True Then
                dtYearDate = myBankParameters.YearEndDate
            End If
            dtWorkingDate = FetchWorkingDate(BranchCode)
            ' The first due date already lies one period after the working date, so nothing is
            ' inserted for the working date itself.
            dtDueDate = DateAdd(DateInterval.Day, StockFreq, dtWorkingDate)
            Do
                With oBStockTrans
                    .Acno = Me.Acno
                    .CustNo = Me.CustNo
                    .BranchCode = Me.BranchCode
                    .StockMth = Month(dtDueDate)
                    .StockYr = Val(VB6.Format(dtDueDate, "YYYY"))
                    .DueDate = dtDueDate
                    .DPEffectiveDate = Me.DPEffectiveDate
                    .DrawingPower = Me.DrawingPower
                    .Margin = Me.MarginPercentage
                    .Operator_Renamed = Me.Operator_Renamed
                    .SecurityCode = Me.SecurityCode
                    'stock value on the screen should be the drawingpower to be derived using the margin % else bDetailsForStock 
                    'will return DP.Derivation is done in UpdateDetails Method of bDetailsForStock
                    .StockValue = Me.StockValue
                    .StockDate = Me.StockEffectiveDate
                    .LimitNo = Me.LimitNumber
                    ' The next due date is worked out before this one is saved, and the loop test
                    ' uses it, so the body always runs at least once. Example: with StockFreq 30
                    ' and the year end 60 days after the working date, due dates at day 30 and day
                    ' 60 are inserted, and the loop stops when day 90 passes the year end.
                    dtDueDate = DateAdd(DateInterval.Day, StockFreq, dtDueDate)
                    ' The same bStockTransaction object is refilled and inserted each time. Its
                    ' save result isn't checked, so the method returns True unless an exception is
                    ' raised.
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With

            Loop While CDate(dtDueDate) <= CDate(dtYearDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateStockSchedule", g_modName)
        Finally
            oBStockTrans = Nothing
            myBankParameters = Nothing
            dtWorkingDate = Nothing
            dtYearDate = Nothing
            dtDueDate = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Checks the limit against the customer credit line chosen by CustCreditLineNo. The amount
    ''' must fit what remains on the line, and the purpose, industry and scheme codes, when
    ''' positive, must each fall inside one of three ranges stored on the line. When the account has
    ''' no customer number, the method returns True without checking anything.
    ''' </summary>
    Private Function isValidCustomerCreditLine() As Boolean
        '   Validations against the customer credit line
        Dim iCustNo As Integer
        Dim oDAccount As CBSData.dAccounts
        Dim rsAccount As DataTable
        Dim oDCustomerCreditLine As CBSData.dCustomerCreditLine
        Dim rsCustomerCreditLine As DataTable
        Dim crAvailableLimit As Decimal

        Try
            oDAccount = New CBSData.dAccounts
            rsAccount = oDAccount.GetRecord(CLng(Me.Acno))
            isValidCustomerCreditLine = True
            crOldLmtAmount = 0
            If rsAccount.Rows.Count > 0 Then
                iCustNo = CInt(rsAccount.Rows(0)("CustomerNumber"))
            End If

            If iCustNo <= 0 Then
                GoTo Exitline
            End If
            ' When editing through authorisation, the stored amount is taken off first, so only
            ' the increase is checked against what remains.
            If AddEdit = AcAddEditEnum.AuthorisationMode Then
                crOldLmtAmount = getOldLimitAmt(Acno, LimitNumber)
            End If


            oDCustomerCreditLine = New CBSData.dCustomerCreditLine
            rsCustomerCreditLine = oDCustomerCreditLine.GetRecord(CustCreditLineNo, iCustNo)
            If rsCustomerCreditLine.Rows.Count <= 0 Then
                isValidCustomerCreditLine = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0982") & "|"     '"Record not found|"
                GoTo Exitline
            End If

            ' Example: a line Amount of 500000 with UsedAmount 400000 leaves 100000. Raising a
            ' limit from 80000 to 150000 asks for 70000 and passes, while a new limit of 150000
            ' asks for the full amount and fails, which adds both the over-limit message and the
            ' available-amount message.
            crAvailableLimit = rsCustomerCreditLine.Rows(0)("Amount") - _
            IIf(IsDBNull(rsCustomerCreditLine.Rows(0)("UsedAmount")) = True, 0, rsCustomerCreditLine.Rows(0)("UsedAmount"))



            If (Me.Amount - crOldLmtAmount) > crAvailableLimit Then
                isValidCustomerCreditLine = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0983") & "|"    '"Limit amount is more than available limit.|"
                ErrorStr = ErrorStr & System.String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0984"), crAvailableLimit) & "|"      '"Available Limit is " & crAvailableLimit & "|"

            End If

            If Me.PurposeId > 0 Then


                ' The bounds are inclusive and any one of the three ranges is enough: with
                ' Purpose1From 10 and Purpose1To 20, a purpose of 20 passes.
                If (Me.PurposeId >= rsCustomerCreditLine.Rows(0)("Purpose1From") And Me.PurposeId <= rsCustomerCreditLine.Rows(0)("Purpose1To")) _
                Or (Me.PurposeId >= rsCustomerCreditLine.Rows(0)("Purpose2From") And Me.PurposeId <= rsCustomerCreditLine.Rows(0)("Purpose2To")) _
                Or (Me.PurposeId >= rsCustomerCreditLine.Rows(0)("Purpose3From") And Me.PurposeId <= rsCustomerCreditLine.Rows(0)("Purpose3To")) Then

                Else
                    isValidCustomerCreditLine = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0985") & "|"     '"Selected purpose is out of customer credit line.|"
                End If

            End If

            If Me.IndustryID > 0 Then
                If (Me.IndustryID >= rsCustomerCreditLine.Rows(0)("Industry1From") And Me.IndustryID <= rsCustomerCreditLine.Rows(0)("Industry1To")) _
                Or (Me.IndustryID >= rsCustomerCreditLine.Rows(0)("Industry2From") And Me.IndustryID <= rsCustomerCreditLine.Rows(0)("Industry2To")) _
                Or (Me.IndustryID >= rsCustomerCreditLine.Rows(0)("Industry3From") And Me.IndustryID <= rsCustomerCreditLine.Rows(0)("Industry3To")) Then
                Else
                    isValidCustomerCreditLine = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0986") & "|"     '"Selected industry is out of customer credit line.|"
                End If
            End If

            If Me.SchemeID > 0 Then
                If (Me.SchemeID >= rsCustomerCreditLine.Rows(0)("Scheme1From") And Me.SchemeID <= rsCustomerCreditLine.Rows(0)("Scheme1To")) _
                Or (Me.SchemeID >= rsCustomerCreditLine.Rows(0)("Scheme2From") And Me.SchemeID <= rsCustomerCreditLine.Rows(0)("Scheme2To")) _
                Or (Me.SchemeID >= rsCustomerCreditLine.Rows(0)("Scheme3From") And Me.SchemeID <= rsCustomerCreditLine.Rows(0)("Scheme3To")) Then

                Else
                    isValidCustomerCreditLine = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0987") & "|"     '"Selected scheme is out of customer credit line.|"
                End If

            End If

Exitline:

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidCustomerCreditLine", g_modName)
        Finally
            oDAccount = Nothing
            oDCustomerCreditLine = Nothing
            rsAccount = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Used only for limits with AgainstSecurityLine 1. It compares the amount, less the stored
    ''' amount when an edit is being authorised, with the drawing power still free on the customer
    ''' security line at the branch working date. A free amount of 0 fails at once.
    ''' </summary>
    Private Function isValidCustSecLineAmount() As Boolean
        'This function validates the used amount in the customer security line table

        Dim dblDP As Decimal
        Dim vWorkingDate As Object
        Try
            vWorkingDate = FetchWorkingDate(BranchCode)
            isValidCustSecLineAmount = True
            crOldLmtAmount = 0

            dblDP = GetMaxDrawingPowerToBeAlloted(Acno, vWorkingDate)
            If dblDP = 0 Then
                isValidCustSecLineAmount = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0988") & "|"      '"Available Limit is 0|"
                Exit Function
            End If

            If AddEdit = AcAddEditEnum.AuthorisationMode Then
                crOldLmtAmount = getOldLimitAmt(Acno, LimitNumber)
            End If

            If (Me.Amount - crOldLmtAmount) > dblDP Then
                isValidCustSecLineAmount = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0989") & "|"       '"Amount is more than available limit|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidCustSecLineAmount", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns False when the customer has no credit line, or none with room left. Only lines with
    ''' Authorised 0 and a Status other than 9 count toward the total. Example: a line of 300000
    ''' with 250000 used and a line of 200000 with nothing used give 250000 available.
    ''' </summary>
    Private Function isCustCrLineExists(ByVal lgCustID As Integer) As Boolean
        Dim oDCustomerCreditLine As CBSData.dCustomerCreditLine
        Dim rsCustomerCreditLine As DataTable
        Dim crAvailableLimit As Decimal

        Try
            isCustCrLineExists = True
            oDCustomerCreditLine = New CBSData.dCustomerCreditLine

            rsCustomerCreditLine = oDCustomerCreditLine.GetListByCustNo(lgCustID)
            If rsCustomerCreditLine.Rows.Count <= 0 Then
                isCustCrLineExists = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0990") & "|"     '"Customer credit line not found|"
                Exit Function
            End If
            'Calculate the total available limit for current customer
            Dim rw As DataRow
            For Each rw In rsCustomerCreditLine.Rows
                If rw("Authorised") = 0 And rw("Status") <> 9 Then
                    crAvailableLimit = crAvailableLimit + rw("Amount") - _
                    IIf(IsDBNull(rw("UsedAmount")) = True, 0, rw("UsedAmount"))
                End If
            Next
            If crAvailableLimit <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0991") & "|"       '"Credit line exists but no limit available|"
                isCustCrLineExists = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isCustCrLineExists", g_modName)
        Finally
            oDCustomerCreditLine = Nothing
            rsCustomerCreditLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Accepts only BorrowalAccountType or CashCredit accounts that bAccounts itself reports as
    ''' valid, and then returns the holder's name and customer number. For an account that isn't
    ''' found, or one that bAccounts rejects, ErrorStr is replaced; for a wrong account type, the
    ''' message is appended.
    ''' </summary>
    Private Function IsValidAccount(ByVal dblAcNo As Double, ByRef sRtnAcName As String, ByRef lgRtnCustNo As Integer) As Boolean
        '   This function returns if account number is valid
        '   Accepts dblAcNo
        '   Returns sRtnAcName, lgRtnCustNo
        Dim oBAcc As bAccounts
        Try

            IsValidAccount = True
            oBAcc = New bAccounts
            If oBAcc.GetRecord(dblAcNo) = True Then
                If oBAcc.BaseType = BaseAccountTypeEnum.BorrowalAccountType Or oBAcc.BaseType = BaseAccountTypeEnum.CashCredit Then
                    If oBAcc.IsValidAccount = False Then
                        IsValidAccount = False
                        ErrorStr = oBAcc.ErrorStr
                        Exit Function
                    Else
                        sRtnAcName = oBAcc.Name
                        lgRtnCustNo = oBAcc.CustomerNumber
                    End If
                Else
                    IsValidAccount = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0992") & "|"      '"Not a borrowal account |"
                End If
            Else
                IsValidAccount = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0171") & "|"      '"Account number not maintained |"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        Finally
            oBAcc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the description for a statistics code, or an empty string when no record is found.
    ''' </summary>
    Private Function FillStatisticsDescr(ByVal intStCode As iEnumClass.spStatictics, ByVal intCode As Short) As String
        Dim oBStatictics As bStatistics
        Try
            Dim strDescr As String = ""
            oBStatictics = New bStatistics

            If oBStatictics.GetRecord(intStCode, intCode, , "") = True Then
                strDescr = oBStatictics.Descr
            End If

            Return strDescr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillStatisticsDescr", g_modName)
        Finally
            oBStatictics = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the bank credit line behind a customer's credit line and returns its title, or an
    ''' empty string if the customer, the customer line or the bank line isn't found. The lookup
    ''' uses the CustCreditLineNo property; both callers pass that same value as lgCrLineNo.
    ''' </summary>
    Private Function GetBankCrTitle(ByVal dblAcNo As Double, ByVal lgCrLineNo As Integer) As String
        Dim lgCustNo As Integer
        Dim oBBankCrLine As bBankCreditLine
        Dim oBCustCrLine As bCustomerCreditLine
        Try

            Dim sCrLineTitle As String = ""

            oBCustCrLine = New bCustomerCreditLine
            oBBankCrLine = New bBankCreditLine

            lgCustNo = gCustomerID(dblAcNo)
            If lgCustNo > 0 Then
                If oBCustCrLine.GetRecord(CustCreditLineNo, lgCustNo) = True Then
                    If oBBankCrLine.GetRecord(oBCustCrLine.BankCrLineNo) = True Then
                        sCrLineTitle = oBBankCrLine.TITLE
                    End If
                End If
            End If
            Return sCrLineTitle

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankCrTitle", g_modName)
        Finally
            oBCustCrLine = Nothing
            oBBankCrLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Called from InsertUpdateRecord in authorisation mode, after rsMain is reloaded and before
    ''' FillRs, so rsMain still holds the stored values while the properties hold the edited ones.
    ''' </summary>
    Private Sub RecordChanges()

        'Function to check the changes..
        'Record the old value and new value to the table(Changehistory table)
        'Note:In case of Authorisation==0 modification of the UsedAmount (RsCustomerCreditLine) and marking as sull complete(Rs & RsChgReg table) no need to enter
        'the changes to the limit while this limit has actually been passed and applied

        Dim oBChangeHistory As bChangeHistory
        Dim oBRunningNumber As bRunningNumbers
        Dim oBCustomerCreditLine As bCustomerCreditLine
        Try


            oBChangeHistory = New bChangeHistory
            oBRunningNumber = New bRunningNumbers
            oBCustomerCreditLine = New bCustomerCreditLine

            ' The same batch number serves every change this object records, including later saves
            ' made through the same object.
            If iCorrectionBatchID = 0 Then
                iCorrectionBatchID = oBRunningNumber.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            Dim vWorkingDate As Object
            vWorkingDate = FetchWorkingDate(BranchCode)
            ' A change in amount goes to the credit line's ShadowUsedAmt at once: going from
            ' 100000 to 120000 adds 20000, and lowering it to 90000 subtracts 10000.
            ' UpdateCustomerCreditLine_PassRejEntry later removes the same difference on pass or
            ' reject.
            If rsMain.Rows(0)("Amount") <> Amount Then
                If oBCustomerCreditLine.GetRecord(CustCreditLineNo, CustNo) Then
                    oBCustomerCreditLine.ShadowUsedAmt = oBCustomerCreditLine.ShadowUsedAmt + (Amount - rsMain.Rows(0)("Amount"))
                    oBCustomerCreditLine.InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End If

            With rsMain
                If .Rows(0)("Amount") <> Amount Then
                    ' Each logged change carries the old and new values as text, plus readable
                    ' labels, tagged with the branch, batch, working date, CorrectionOpr, account
                    ' and limit number.
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "Amount", CStr(.Rows(0)("Amount")), CStr("Old Limit Amt:" & .Rows(0)("Amount")), CStr(Amount), "New Limit Amt:" & CStr(Amount), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)
                End If
                ' Date fields are compared only when the stored value isn't null, so setting a
                ' date that was empty before is not logged.
                If Not IsDBNull(.Rows(0)("SanctionDate")) Then
                    If CDate(.Rows(0)("SanctionDate")) <> CDate(SanctionDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "SanctionDate", CStr(.Rows(0)("SanctionDate")), CStr("Old SanctionDate:" & .Rows(0)("SanctionDate")), CStr(SanctionDate), CStr("New Sanction Date:" & SanctionDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If
                If Not IsDBNull(.Rows(0)("EffectiveDate")) Then
                    If CDate(.Rows(0)("EffectiveDate")) <> CDate(EffectiveDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "EffectiveDate", CStr(.Rows(0)("EffectiveDate")), CStr("Old EffectiveDate:" & .Rows(0)("EffectiveDate")), CStr(EffectiveDate), CStr("New Effective Date:" & EffectiveDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If
                If Not IsDBNull(.Rows(0)("RenewalDate")) Then
                    If CDate(.Rows(0)("RenewalDate")) <> CDate(RenewalDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "RenewalDate", CStr(.Rows(0)("RenewalDate")), CStr("Old RenewalDate:" & .Rows(0)("RenewalDate")), CStr(RenewalDate), CStr("New Renewal Date:" & RenewalDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If
                ' Non-date fields are compared directly; with Option Strict Off, the column value
                ' and the property are compared late-bound.
                If .Rows(0)("Margin") <> MarginPercentage Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "Margin", CStr(.Rows(0)("Margin")), CStr("Old Margin Perc:" & .Rows(0)("Margin")), CStr(MarginPercentage), "New Margin Perc:" & CStr(MarginPercentage), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)
                End If
                If .Rows(0)("StockValue") <> StockValue Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "StockValue", CStr(.Rows(0)("StockValue")), CStr("Old StockValue:" & .Rows(0)("StockValue")), CStr(StockValue), "New StockValue:" & CStr(StockValue), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                End If
                If .Rows(0)("DrawingPower") <> DrawingPower Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "DrawingPower", CStr(.Rows(0)("DrawingPower")), CStr("Old DrawingPower:" & .Rows(0)("DrawingPower")), CStr(DrawingPower), "New DrawingPower:" & CStr(DrawingPower), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)
                End If
                If Not IsDBNull(.Rows(0)("DPEffectiveDate")) Then
                    If CDate(.Rows(0)("DPEffectiveDate")) <> CDate(DPEffectiveDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "DPEffectiveDate", CStr(.Rows(0)("DPEffectiveDate")), CStr("Old DPEffectiveDate:" & .Rows(0)("DPEffectiveDate")), CStr(DPEffectiveDate), CStr("New DPEffectiveDate:" & DPEffectiveDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)
                    End If
                End If
                If .Rows(0)("DocumentType") <> DocumentType Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "DocumentType", CStr(.Rows(0)("DocumentType")), CStr("Old DocumentType:" & .Rows(0)("DocumentType")), CStr(DocumentType), "New DocumentType:" & CStr(DocumentType), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)
                End If

                If .Rows(0)("DocumentValue") <> DocumentValue Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "DocumentValue", CStr(.Rows(0)("DocumentValue")), CStr("Old DocumentValue:" & .Rows(0)("DocumentValue")), CStr(DocumentValue), "New DocumentType:" & CStr(DocumentValue), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)
                End If
                If .Rows(0)("StampAmount") <> StampAmount Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "StampAmount", CStr(.Rows(0)("StampAmount")), CStr("Old StampAmount:" & .Rows(0)("StampAmount")), CStr(StampAmount), "New StampAmount:" & CStr(StampAmount), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                End If
                If Not IsDBNull(.Rows(0)("DocumentDate")) Then
                    If CDate(.Rows(0)("DocumentDate")) <> CDate(DocumentDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "DocumentDate", CStr(.Rows(0)("DocumentDate")), CStr("Old DocumentDate:" & .Rows(0)("DocumentDate")), CStr(DocumentDate), CStr("New DocumentDate:" & DocumentDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If
                If Not IsDBNull(.Rows(0)("DocEffectiveDate")) Then
                    If CDate(.Rows(0)("DocEffectiveDate")) <> CDate(DocEffectiveDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "DocEffectiveDate", CStr(.Rows(0)("DocEffectiveDate")), CStr("Old DocEffectiveDate:" & .Rows(0)("DocEffectiveDate")), CStr(DocEffectiveDate), CStr("New DocEffectiveDate:" & DocEffectiveDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If


                If Not IsDBNull(.Rows(0)("DocRenewalDate")) Then
                    If CDate(.Rows(0)("DocRenewalDate")) <> CDate(DocRenewalDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "DocRenewalDate", CStr(.Rows(0)("DocRenewalDate")), CStr("Old Doc RenewalDate:" & .Rows(0)("DocRenewalDate")), CStr(DocRenewalDate), CStr("New Doc RenewalDate:" & DocRenewalDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If
                If .Rows(0)("DocDetails") <> DocDetails Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "DocDetails", CStr(.Rows(0)("DocDetails")), CStr("Old Document Value:" & .Rows(0)("DocDetails")), DocDetails, "New Document Value:" & DocDetails, Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                End If
                If .Rows(0)("StockFreq") <> StockFreq Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "StockFreq", CStr(.Rows(0)("StockFreq")), CStr("Old Stock Freq:" & .Rows(0)("StockFreq")), CStr(StockFreq), "New Stock Freq:" & CStr(StockFreq), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)
                End If
                If Not IsDBNull(.Rows(0)("StockEffectiveDate")) Then
                    If CDate(.Rows(0)("StockEffectiveDate")) <> CDate(StockEffectiveDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "StockEffectiveDate", CStr(.Rows(0)("StockEffectiveDate")), CStr("Old Stock EffectiveDate:" & .Rows(0)("StockEffectiveDate")), CStr(StockEffectiveDate), CStr("New Stock EffectiveDate:" & StockEffectiveDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If
                If Not IsDBNull(.Rows(0)("StockRenewalDate")) Then
                    If IsDBNull(.Rows(0)("StockRenewalDate")) Or CDate(.Rows(0)("StockRenewalDate")) <> CDate(StockRenewalDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "StockRenewalDate", CStr(.Rows(0)("StockRenewalDate")), CStr("Old Stock RenewalDate:" & .Rows(0)("StockRenewalDate")), CStr(StockRenewalDate), CStr("New Stock RenewalDate:" & StockRenewalDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If
                If .Rows(0)("InspFreq") <> InspFreq Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "InspFreq", CStr(.Rows(0)("InspFreq")), CStr("Old Inspection Freq:" & .Rows(0)("InspFreq")), CStr(InspFreq), "New Inspection Freq:" & CStr(InspFreq), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                End If
                If .Rows(0)("InspBy") <> InspBy Then
                    oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "InspBy", CStr(.Rows(0)("InspBy")), CStr("Old Inspection By:" & .Rows(0)("InspBy")), InspBy, "New Inspection By:" & InspBy, Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)


                End If
                If Not IsDBNull(.Rows(0)("InspDate")) Then
                    If CDate(.Rows(0)("InspDate")) <> CDate(InspDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "InspDate", CStr(.Rows(0)("InspDate")), CStr("Old Inspection Date:" & .Rows(0)("InspDate")), CStr(InspDate), CStr("New Inspection Date:" & InspDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If
                If Not IsDBNull(.Rows(0)("InspRenewalDate")) Then
                    If CDate(.Rows(0)("InspRenewalDate")) <> CDate(InspRenewalDate) Then
                        oBChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Limit", "InspRenewalDate", CStr(.Rows(0)("InspRenewalDate")), CStr("Old Inspection Ren Date:" & .Rows(0)("InspRenewalDate")), CStr(InspRenewalDate), CStr("New Inspection Ren Date:" & InspRenewalDate), Acno, , vWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber)

                    End If
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            oBChangeHistory = Nothing
            oBRunningNumber = Nothing
            oBCustomerCreditLine = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Undoes a correction batch on the limit row in rsMain, which must already hold the record
    ''' (Reject loads it first), and saves the row. Each change row's FieldCode is used as a column
    ''' position in rsMain, so a FieldCode of 3 restores the fourth column from OldValue. Returns
    ''' True only when the row exists and the save succeeds.
    ''' </summary>
    Public Function UpdateLimitOldValuesByRejection(ByVal lgBatchId As Integer, ByVal dblAcNo As Double, ByVal intLmtNo As Short, ByVal lgBranchId As Integer) As Boolean

        Dim oDChangeHistory As CBSData.dChangeHistory
        Dim rsChangeHistory As DataTable
        Dim oDLienMaster As CBSData.dLimit
        Dim rWw As DataRow
        Dim sF As Short
        Try
            oDChangeHistory = New CBSData.dChangeHistory

            oDLienMaster = New CBSData.dLimit

            rsChangeHistory = oDChangeHistory.GetListByBatchId(lgBatchId, lgBranchId, dblAcNo, intLmtNo)
            If rsMain.Rows.Count > 0 Then
                If rsChangeHistory.Rows.Count > 0 Then
                    For Each rWw In rsChangeHistory.Rows
                        For sF = 0 To rsMain.Columns.Count - 1
                            If sF = rWw("FieldCode") Then
                                rsMain.Rows(0)(sF) = rWw("OldValue")
                                Exit For
                            End If
                        Next
                    Next rWw
                End If
                If oDLienMaster.InsertUpdateRecord(rsMain) Then
                    UpdateLimitOldValuesByRejection = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLimitOldValuesByRejection", g_modName)
        Finally
            oDChangeHistory = Nothing
            oDLienMaster = Nothing
            rsChangeHistory = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored amount of the limit, or 0 when no row is found, so a new limit is checked
    ''' for its full amount.
    ''' </summary>
    Private Function getOldLimitAmt(ByVal dblAcNo As Double, ByVal intLmtNo As Short) As Decimal
        Dim oDLimit As CBSData.dLimit
        Dim rsLimit As DataTable
        Try
            oDLimit = New CBSData.dLimit
            rsLimit = oDLimit.GetRecord(dblAcNo, intLmtNo)
            If rsLimit.Rows.Count > 0 Then
                getOldLimitAmt = rsLimit.Rows(0)("Amount")
            Else
                getOldLimitAmt = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getOldLimitAmt", g_modName)
        Finally
            rsLimit = Nothing
            oDLimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns False when the statistics record for the security code isn't found.
    ''' </summary>
    Private Function IsCleanSecurity(ByVal intSecCode As Short) As Boolean
        '   This function checks if security is clean or not
        '   Accepts intSecCode
        Dim oBStatictics As bStatistics
        Try

            oBStatictics = New bStatistics

            If oBStatictics.GetRecord(38, intSecCode) = True Then
                If oBStatictics.BaseCode = 0 Then 'BaseCode = 0 => Clean
                    IsCleanSecurity = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCleanSecurity", g_modName)
        Finally
            oBStatictics = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds the amount to the credit line's ShadowUsedAmt. A missing credit line returns True with
    ''' no change, so to a caller it looks the same as a successful save.
    ''' </summary>
    Private Function UpdateCustomerCrLineShadowValue(ByVal pCustNo As Integer, ByVal pCustCrLineNo As Integer, _
            ByVal pAmount As Decimal) As Boolean
        Dim oBCustCrLine As bCustomerCreditLine
        Dim Result As Boolean
        Try
            Result = True
            oBCustCrLine = New bCustomerCreditLine
            If oBCustCrLine.GetRecord(pCustCrLineNo, pCustNo) = True Then
                oBCustCrLine.ShadowUsedAmt = oBCustCrLine.ShadowUsedAmt + pAmount
                Result = oBCustCrLine.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerCrLineShadowValue ", g_modName)
        Finally
            oBCustCrLine = Nothing
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Same pattern, but for UsedAmount: when a new limit is saved with Authorised 0, its amount
    ''' counts as used at once instead of going through the shadow amount.
    ''' </summary>
    Private Function UpdateCustCrLine_AuthoEntry(ByVal pCustNo As Integer, ByVal pCustCrLineNo As Integer, _
            ByVal pAmount As Decimal) As Boolean
        Dim oBCustCrLine As bCustomerCreditLine
        Dim Result As Boolean
        Try
            Result = True
            oBCustCrLine = New bCustomerCreditLine
            'Fetch the customer credit line record using CustNo, CustCrLineNo
            If oBCustCrLine.GetRecord(pCustCrLineNo, pCustNo) = True Then
                oBCustCrLine.UsedAmount = oBCustCrLine.UsedAmount + pAmount
                Result = oBCustCrLine.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
            oBCustCrLine = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustCrLine_AuthoEntry", g_modName)
        Finally
            oBCustCrLine = Nothing

        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Any available frozen-limit row for the account and limit counts as frozen.
    ''' </summary>
    Private Function isLimitAlreadyFreezed(ByVal pAcNo As Double, ByVal pLimitNo As Short) As Boolean
        Dim oBFrozeLmt As bFrozenLimit
        Try
            oBFrozeLmt = New bFrozenLimit
            'For each limit there shoould be only one frozen limit record, thats why not doing GetAvailableList function
            If oBFrozeLmt.GetAvailableListByAcno_LmtNo(pAcNo, pLimitNo).Rows.Count > 0 Then
                isLimitAlreadyFreezed = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isLimitAlreadyFreezed", g_modName)
        Finally
            oBFrozeLmt = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Sets Status 9 on every limit row the data layer returns for the account and saves the whole
    ''' table in one call. An account with no such rows returns True without saving anything.
    ''' </summary>
    Public Function MarkLimitAsCloseOnAcClosing(ByVal pdblAcNo As Double) As Boolean
        Dim oDLimit As CBSData.dLimit
        Dim rsP As DataTable
        Try
            oDLimit = New CBSData.dLimit
            rsP = oDLimit.GetRsForAcClosing(pdblAcNo)
            If rsP Is Nothing Or rsP.Rows.Count = 0 Then
                MarkLimitAsCloseOnAcClosing = True
            Else
                Dim rw As DataRow = rsP.Rows(0)
                For Each rw In rsP.Rows
                    rw("Status") = 9
                Next
                rw = rsP.Rows(0)
                MarkLimitAsCloseOnAcClosing = oDLimit.InsertUpdateRecord(rsP)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkLimitAsCloseOnAcClosing", g_modName)
        Finally
            oDLimit = Nothing
            rsP = Nothing
        End Try
    End Function

End Class
