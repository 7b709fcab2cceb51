''' <summary>
''' Keeps one lost or stop-payment entry for an instrument of type III_DDBearerCert or V_PayOrders
''' as properties that mirror a single DataTable row. GetRecord, GetRecordOnInstNo or
''' GetRecordOnBatch load that row through dDraftLost, and FillProperties copies it into the
''' properties. Saving runs IsValid and then InsertUpdateRecord. InsertUpdateRecord checks that
''' operator and supervisor differ, copies the properties back with FillRs by OperationType, writes
''' the row, updates the instrument's status and, for pay-order authorisations, posts charge
''' vouchers. The fIs... functions only read other tables and append reasons to ErrorStr.
''' OperationType, DDBCType and RejectEntry pick the branches, so set them before saving.
''' </summary>
Public Class bDraftLost
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError so every rethrown exception names this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDraftLost"
    Private mvarBranchCode As Int32
    Private mvarBatchNo As Int32
    Private mvarDDMTTT As String
    ''' <summary>
    ''' Object so it can hold DBNull.Value from FillProperties as well as a date; the IsDateNull and
    ''' IsDate checks in IsValid and FillRs depend on that.
    ''' </summary>
    Private mvarTransactionDate As Object
    Private mvarIssueDate As Object
    Private mvarAmount As Decimal
    Private mvaralphaseries As String
    Private mvarInstrumentNumber As Int32
    Private mvarNoOfPages As Int32
    Private mvarProtectionNo As Int32
    Private mvarSubTrCode As String
    Private mvarFavouring As String
    Private mvarBranchName As String
    Private mvarRemark1 As String
    Private mvarRemark2 As String
    Private mvarValid As Int32
    Private mvarStatus As Int16
    Private mvarisLostDDAuthorised As Int16
    Private mvarLostBranchCode As Int16
    ''' <summary>
    ''' String backing for an Object property, so a date assigned through LostDate is kept as its
    ''' text form.
    ''' </summary>
    Private mvarLostDate As String  '-- date of lost/stolen
    Private mvarDraftCode As Double
    Private mvarByBank_Party As Int16
    Private mvarRemarks As String
    Private mvarRefNo As String
    Private mvarDDBCType As Enums.EnumClass.RemittanceParam
    Private mvarOperator As Int16
    Private mvarSupervisor As Int16
    Private mvarIsReversed As Int16
    Private mvarIsReverseAuthorised As Int16
    Private mvarReversalOperator As Int16
    Private mvarReversalSupervisor As Int16
    ''' <summary>
    ''' Object for the same reason as the other dates, but FillProperties stores "" rather than
    ''' DBNull here when the column is null.
    ''' </summary>
    Private mvarReversalDate As Object
    Private mvarSysChargesAmount As Decimal
    Private mvarChargesAmount As Decimal
    Private mvarDebitAcno As Double
    ''' <summary>
    ''' When True on an authorisation operation, FillRs, fMarkPOCancelRevalAutho and
    ''' InsertUpdateRecord take their rejection branches instead of approving the entry.
    ''' </summary>
    Private mvarRejectEntry As Boolean
    ''' <summary>
    ''' Serves as the voucher builder in PostAcEntryForStopPayChg and as the target for instrument
    ''' status marking; several methods replace it with a new instance, so values a caller sets on
    ''' it beforehand do not survive those calls.
    ''' </summary>
    Public mTrnDailyMtlyTrans As New bDailyTransactions
    Public mRemitPara As New bRemitParameters
    ''' <summary>
    ''' Loaded and updated by fMarkPOCancelRevalAutho when the instrument is a pay order.
    ''' </summary>
    Public mPOTrans As New bPayOrderTransactions
    ''' <summary>
    ''' OperationType is what the caller is doing now and drives FillRs and every validation branch;
    ''' DBOperationType is the TrnIndicator read back from the stored row.
    ''' </summary>
    Private mvarOperationType As Enums.EnumClass.RemitTransOperationType
    Private mvarDBOperationType As Enums.EnumClass.RemitTransOperationType
    ''' <summary>
    ''' Written as DenominationFlag on every charge voucher.
    ''' </summary>
    Private Const vcYesFlag As Short = 1
    ''' <summary>
    ''' Holds the row that the Get methods load and that InsertUpdateRecord writes; FillProperties
    ''' and FillRs touch only Rows(0), so the table needs at least one row before either runs.
    ''' GetBranchName also reuses this field.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Messages are only appended here, separated by | or line breaks, so a caller reusing the
    ''' object still sees earlier messages unless it clears the string.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Branch working date from FetchWorkingDate, refreshed by the load and save methods before
    ''' they compare it with IssueDate.
    ''' </summary>
    Private vWorkingDate As Object
    Public mChargesCal As New bChargeCalc
    Public mChargeSubPat As New bChargesSubPattern
    Private mvarSysCalculatedCharges As Decimal
    Private mvarChgSubPattern As String
    Private mvarChgPattern As String
    Private mvarChargesDesc As String
    ''' <summary>
    ''' FillRs writes it to the CashierAuto column on every call; on a rejected pay-order
    ''' authorisation a positive value selects the cashier entry to reject, and 0 skips the reject.
    ''' </summary>
    Private mvarCashierAuto As Integer
    ''' <summary>
    ''' Created on demand in InsertUpdateRecord; a cashier reject runs only when blnUpdateCashier is
    ''' True, CashierAuto is positive and the authorisation is rejected.
    ''' </summary>
    Public CashierTrn As bCashierTransactions
    Public blnUpdateCashier As Boolean
    ' For TDS processing
    Private strVoucherStr As String
    ''' <summary>
    ''' FillRs stores it only for IS_PO and RE_b_TT_L, and it goes on the credit leg of the charge
    ''' voucher.
    ''' </summary>
    Private mvarServiceTaxVoucherInfo As String

    ''' <summary>
    ''' GetSysCalcCharges sets it, through IsValid and again after charges are posted, and it is
    ''' recorded next to ChargesAmount in the income record.
    ''' </summary>
    Public Property SysCalculatedCharges() As Decimal
        Get
            SysCalculatedCharges = mvarSysCalculatedCharges
        End Get
        Set(ByVal value As Decimal)
            mvarSysCalculatedCharges = value
        End Set
    End Property
    Public Property ChgSubPattern() As String
        Get
            ChgSubPattern = mvarChgSubPattern
        End Get
        Set(ByVal value As String)
            mvarChgSubPattern = value
        End Set
    End Property

    Public Property ChgPattern() As String
        Get
            ChgPattern = mvarChgPattern
        End Get
        Set(ByVal value As String)
            mvarChgPattern = value
        End Set
    End Property
    Public Property SysChargesAmount() As Decimal
        Get
            SysChargesAmount = mvarSysChargesAmount
        End Get
        Set(ByVal value As Decimal)
            mvarSysChargesAmount = value
        End Set
    End Property
    ''' <summary>
    ''' Amount actually posted by PostAcEntryForStopPayChg; a value of 0 or less posts no voucher.
    ''' </summary>
    Public Property ChargesAmount() As Decimal
        Get
            ChargesAmount = mvarChargesAmount
        End Get
        Set(ByVal value As Decimal)
            mvarChargesAmount = value
        End Set
    End Property

    Public Property DBOperationType() As Enums.EnumClass.RemitTransOperationType
        Get
            DBOperationType = mvarDBOperationType
        End Get
        Set(ByVal value As Enums.EnumClass.RemitTransOperationType)
            mvarDBOperationType = value
        End Set
    End Property

    Public Property OperationType() As Enums.EnumClass.RemitTransOperationType
        Get
            OperationType = mvarOperationType
        End Get
        Set(ByVal value As Enums.EnumClass.RemitTransOperationType)
            mvarOperationType = value
        End Set
    End Property

    Public Property RejectEntry() As Boolean
        Get
            RejectEntry = mvarRejectEntry
        End Get
        Set(ByVal value As Boolean)
            mvarRejectEntry = value
        End Set
    End Property


    Public Property DDBCType() As Enums.EnumClass.RemittanceParam
        Get
            DDBCType = mvarDDBCType
        End Get
        Set(ByVal value As Enums.EnumClass.RemittanceParam)
            mvarDDBCType = value
        End Set
    End Property

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Int32)
            mvarBranchCode = value
        End Set
    End Property
    Public Property LostBranchCode() As Int16
        Get
            LostBranchCode = mvarLostBranchCode
        End Get
        Set(ByVal value As Int16)
            mvarLostBranchCode = value
        End Set
    End Property

    Public Property BatchNo() As Int32
        Get
            BatchNo = mvarBatchNo
        End Get
        Set(ByVal value As Int32)
            mvarBatchNo = value
        End Set
    End Property

    Public Property DDMTTT() As String
        Get
            DDMTTT = mvarDDMTTT
        End Get
        Set(ByVal value As String)
            mvarDDMTTT = value
        End Set
    End Property

    Public Property TransactionDate() As Object
        Get
            TransactionDate = mvarTransactionDate
        End Get
        Set(ByVal value As Object)
            mvarTransactionDate = value
        End Set
    End Property

    Public Property IssueDate() As Object
        Get
            IssueDate = mvarIssueDate
        End Get
        Set(ByVal value As Object)
            mvarIssueDate = value
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Concatenating "" turns Nothing into "", so callers can compare with "" without a null check.
    ''' </summary>
    Public Property alphaseries() As String
        Get
            alphaseries = mvaralphaseries & ""
        End Get
        Set(ByVal value As String)
            mvaralphaseries = value
        End Set
    End Property
    Public Property InstrumentNumber() As Int32
        Get
            InstrumentNumber = mvarInstrumentNumber
        End Get
        Set(ByVal value As Int32)
            mvarInstrumentNumber = value
        End Set
    End Property
    Public Property NoOfPages() As Int32
        Get
            NoOfPages = mvarNoOfPages
        End Get
        Set(ByVal value As Int32)
            mvarNoOfPages = value
        End Set
    End Property
    Public Property ProtectionNo() As Int32
        Get
            ProtectionNo = mvarProtectionNo
        End Get
        Set(ByVal value As Int32)
            mvarProtectionNo = value
        End Set
    End Property
    Public Property SUBTRCODE() As String
        Get
            SUBTRCODE = mvarSubTrCode
        End Get
        Set(ByVal value As String)
            mvarSubTrCode = value
        End Set
    End Property

    Public Property Favouring() As String
        Get
            Favouring = mvarFavouring
        End Get
        Set(ByVal value As String)
            mvarFavouring = value
        End Set
    End Property
    Public Property BranchName() As String
        Get
            BranchName = mvarBranchName
        End Get
        Set(ByVal value As String)
            mvarBranchName = value
        End Set
    End Property
    Public Property Remark1() As String
        Get
            Remark1 = mvarRemark1
        End Get
        Set(ByVal value As String)
            mvarRemark1 = value
        End Set
    End Property
    Public Property Remark2() As String
        Get
            Remark2 = mvarRemark2
        End Get
        Set(ByVal value As String)
            mvarRemark2 = value
        End Set
    End Property
    Public Property Valid() As Int32
        Get
            Valid = mvarValid
        End Get
        Set(ByVal value As Int32)
            mvarValid = value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Int16)
            mvarStatus = value
        End Set
    End Property
    Public Property isLostDDAuthorised() As Int16
        Get
            isLostDDAuthorised = mvarisLostDDAuthorised
        End Get
        Set(ByVal value As Int16)
            mvarisLostDDAuthorised = value
        End Set
    End Property
    ''' <summary>
    ''' InsertUpdateRecord compares it with Supervisor, and equal values block an entry
    ''' authorisation.
    ''' </summary>
    Public Property Operator_Renamed() As Int16
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Int16)
            mvarOperator = value
        End Set
    End Property

    Public Property ReversalOperator() As Int16
        Get
            ReversalOperator = mvarReversalOperator
        End Get
        Set(ByVal value As Int16)
            mvarReversalOperator = value
        End Set
    End Property

    Public Property Supervisor() As Int16
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Int16)
            mvarSupervisor = value
        End Set
    End Property

    Public Property ReversalSupervisor() As Int16
        Get
            ReversalSupervisor = mvarReversalSupervisor
        End Get
        Set(ByVal value As Int16)
            mvarReversalSupervisor = value
        End Set
    End Property
    Public Property IsReversed() As Int16
        Get
            IsReversed = mvarIsReversed
        End Get
        Set(ByVal value As Int16)
            mvarIsReversed = value
        End Set
    End Property
    Public Property IsReverseAuthorised() As Int16
        Get
            IsReverseAuthorised = mvarIsReverseAuthorised
        End Get
        Set(ByVal value As Int16)
            mvarIsReverseAuthorised = value
        End Set
    End Property
    Public Property ReversalDate() As Object
        Get
            ReversalDate = mvarReversalDate
        End Get
        Set(ByVal value As Object)
            mvarReversalDate = value
        End Set
    End Property

    Public Property DraftCode() As Double
        Get
            DraftCode = mvarDraftCode
        End Get
        Set(ByVal value As Double)
            mvarDraftCode = value
        End Set
    End Property
    ''' <summary>
    ''' Account to charge; with 0 no charge income account is looked up, so PostAcEntryForStopPayChg
    ''' posts nothing.
    ''' </summary>
    Public Property DebitAcno() As Double
        Get
            DebitAcno = mvarDebitAcno
        End Get
        Set(ByVal value As Double)
            mvarDebitAcno = value
        End Set
    End Property

    ''' <summary>
    ''' The getter calls getChargesDesc on every read, so the result follows ChgPattern and
    ''' ChgSubPattern at the time of reading.
    ''' </summary>
    Public Property ChargesDesc() As String
        Get
            ChargesDesc = getChargesDesc()
        End Get
        Set(ByVal value As String)
            mvarChargesDesc = value
        End Set
    End Property

    Public Property LostDate() As Object
        Get
            LostDate = mvarLostDate
        End Get
        Set(ByVal value As Object)
            mvarLostDate = value
        End Set
    End Property
    Public Property RefNo() As String
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal value As String)
            mvarRefNo = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property
    Public Property ByBank_Party() As Int16
        Get
            ByBank_Party = mvarByBank_Party
        End Get
        Set(ByVal value As Int16)
            mvarByBank_Party = value
        End Set
    End Property
    Property ServiceTaxVoucherInfo() As String
        Get
            ServiceTaxVoucherInfo = mvarServiceTaxVoucherInfo
        End Get
        Set(ByVal value As String)
            mvarServiceTaxVoucherInfo = value
        End Set
    End Property
    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCashierAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties, so callers must check that a row exists first.
    ''' Null numbers become 0 and null strings become "". Integer columns go through implicit
    ''' narrowing, so a value outside Int16 throws OverflowException, which is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim Rs As DataTable
        Try

            Rs = rsMain
            ' IIf evaluates both arguments, so every Item lookup runs even when the column is
            ' null; a column name missing from the row raises ArgumentException, which is rethrown
            ' through LANVOVEXError.
            BranchCode = IIf(IsDBNull(Rs.Rows(0).Item("BranchCode")), 0, Rs.Rows(0).Item("BranchCode"))
            LostBranchCode = IIf(IsDBNull(Rs.Rows(0).Item("LostBranchCode")), 0, Rs.Rows(0).Item("LostBranchCode"))
            DDMTTT = IIf(IsDBNull(Rs.Rows(0).Item("DDMTTT")), "", Rs.Rows(0).Item("DDMTTT"))
            ' Dates keep DBNull.Value rather than a default, so the IsDateNull checks in IsValid
            ' and InsertUpdateRecord can tell that a date is missing.
            TransactionDate = IIf(IsDBNull(Rs.Rows(0).Item("TransactionDate")), DBNull.Value, Rs.Rows(0).Item("TransactionDate"))
            IssueDate = IIf(IsDBNull(Rs.Rows(0).Item("IssueDate")), DBNull.Value, Rs.Rows(0).Item("IssueDate"))
            Amount = IIf(IsDBNull(Rs.Rows(0).Item("Amount")), 0, Rs.Rows(0).Item("Amount"))
            alphaseries = IIf(IsDBNull(Rs.Rows(0).Item("AlphaSeries")), "", Rs.Rows(0).Item("AlphaSeries"))
            InstrumentNumber = IIf(IsDBNull(Rs.Rows(0).Item("InstrumentNumber")), 0, Rs.Rows(0).Item("InstrumentNumber"))
            NoOfPages = IIf(IsDBNull(Rs.Rows(0).Item("NoOfPages")), 0, Rs.Rows(0).Item("NoOfPages"))
            ProtectionNo = IIf(IsDBNull(Rs.Rows(0).Item("ProtectionNo")), 0, Rs.Rows(0).Item("ProtectionNo"))
            SUBTRCODE = IIf(IsDBNull(Rs.Rows(0).Item("subTrCode")), "", Rs.Rows(0).Item("subTrCode"))
            Favouring = IIf(IsDBNull(Rs.Rows(0).Item("Favouring")), "", Rs.Rows(0).Item("Favouring"))
            BranchName = IIf(IsDBNull(Rs.Rows(0).Item("BranchName")), "", Rs.Rows(0).Item("BranchName"))
            Remark1 = IIf(IsDBNull(Rs.Rows(0).Item("Remark1")), "", Rs.Rows(0).Item("Remark1"))
            Remark2 = IIf(IsDBNull(Rs.Rows(0).Item("Remark2")), "", Rs.Rows(0).Item("Remark2"))
            Valid = IIf(IsDBNull(Rs.Rows(0).Item("Valid")), 0, Rs.Rows(0).Item("Valid"))
            DraftCode = IIf(IsDBNull(Rs.Rows(0).Item("draftcode")), 0, Rs.Rows(0).Item("draftcode"))
            Status = IIf(IsDBNull(Rs.Rows(0).Item("Status")), 0, Rs.Rows(0).Item("Status"))
            isLostDDAuthorised = IIf(IsDBNull(Rs.Rows(0).Item("isLostDDAuthorised")), 0, Rs.Rows(0).Item("isLostDDAuthorised"))
            Operator_Renamed = IIf(IsDBNull(Rs.Rows(0).Item("operator")), 0, Rs.Rows(0).Item("operator"))
            Supervisor = IIf(IsDBNull(Rs.Rows(0).Item("Supervisor")), 0, Rs.Rows(0).Item("Supervisor"))
            ReversalOperator = IIf(IsDBNull(Rs.Rows(0).Item("Reversaloperator")), 0, Rs.Rows(0).Item("Reversaloperator"))
            ReversalSupervisor = IIf(IsDBNull(Rs.Rows(0).Item("ReversalSupervisor")), 0, Rs.Rows(0).Item("ReversalSupervisor"))
            IsReversed = IIf(IsDBNull(Rs.Rows(0).Item("IsReversed")), 0, Rs.Rows(0).Item("IsReversed"))
            IsReverseAuthorised = IIf(IsDBNull(Rs.Rows(0).Item("IsReverseauthorised")), 0, Rs.Rows(0).Item("IsReverseauthorised"))
            ' A null ReversalDate becomes "", and FillRs writes it back as DBNull because
            ' IsDate("") is False.
            ReversalDate = IIf(IsDBNull(Rs.Rows(0).Item("ReversalDate")), "", Rs.Rows(0).Item("ReversalDate"))
            SysChargesAmount = IIf(IsDBNull(Rs.Rows(0).Item("SysChargesAmount")), 0, Rs.Rows(0).Item("SysChargesAmount"))
            ChargesAmount = IIf(IsDBNull(Rs.Rows(0).Item("ChargesAmount")), 0, Rs.Rows(0).Item("ChargesAmount"))
            ChgSubPattern = IIf(IsDBNull(Rs.Rows(0).Item("ChgSubPattern")), "", Rs.Rows(0).Item("ChgSubPattern"))
            ChgPattern = IIf(IsDBNull(Rs.Rows(0).Item("ChgPattern")), "", Rs.Rows(0).Item("ChgPattern"))
            DebitAcno = IIf(IsDBNull(Rs.Rows(0).Item("DebitAcNo")), 0, Rs.Rows(0).Item("DebitAcNo"))
            ' The stored TrnIndicator goes into DBOperationType, not OperationType, so loading a
            ' row never changes which branch FillRs takes.
            DBOperationType = CType(IIf(IsDBNull(Rs.Rows(0).Item("TrnIndicator")), 0, Rs.Rows(0).Item("TrnIndicator")), Enums.EnumClass.RemitTransOperationType)
            ' IsDate is tested instead of IsDBNull, so any value that is not a date, DBNull
            ' included, becomes "".
            LostDate = IIf(IsDate(Rs.Rows(0).Item("LostDate")), Rs.Rows(0).Item("LostDate"), "")
            ServiceTaxVoucherInfo = IIf(IsDBNull(Rs.Rows(0).Item("ServiceTaxVoucherInfo")), "", Rs.Rows(0).Item("ServiceTaxVoucherInfo"))
            Remarks = IIf(IsDBNull(Rs.Rows(0).Item("Remarks")), "", Rs.Rows(0).Item("Remarks"))
            RefNo = IIf(IsDBNull(Rs.Rows(0).Item("RefNo")), "", Rs.Rows(0).Item("RefNo"))
            ByBank_Party = IIf(IsDBNull(Rs.Rows(0).Item("ByBank_Party")), 0, Rs.Rows(0).Item("ByBank_Party"))
            CashierAuto = IIf(IsDBNull(Rs.Rows(0).Item("CashierAuto")), 0, Rs.Rows(0).Item("CashierAuto"))
            Rs = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies properties into rsMain.Rows(0) for InsertUpdateRecord to write, and OperationType
    ''' decides which columns change. Zero numbers and empty strings become DBNull, the reverse of
    ''' FillProperties. A stored 0 therefore reads back as 0 and is written back as null.
    ''' </summary>
    Private Sub FillRs()
        Dim Rs As DataTable
        Try
            Rs = rsMain
            ' OperationType 0 stores DBNull; otherwise the row records the latest operation, and a
            ' rejected reversal authorisation overwrites it further down.
            Rs.Rows(0).Item("TrnIndicator") = IIf(OperationType = 0, DBNull.Value, OperationType)
            ' Only entries and reversal entries copy the full field set. The four authorisation
            ' operations skip this block and change only their own flags, so for them the row must
            ' already hold the data a Get method loaded.
            If OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Or OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Or OperationType = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Or OperationType = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                ' BatchNo is copied only for IS_LD and IS_PO entries, so a reversal keeps the
                ' batch of the original entry.
                If OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Or OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Then
                    Rs.Rows(0).Item("BatchNo") = IIf(BatchNo = 0, DBNull.Value, BatchNo)
                End If
                Rs.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                Rs.Rows(0).Item("LostBranchCode") = IIf(LostBranchCode = 0, DBNull.Value, LostBranchCode)
                Rs.Rows(0).Item("DDMTTT") = IIf(DDMTTT = "", DBNull.Value, DDMTTT)
                Rs.Rows(0).Item("TransactionDate") = IIf(IsDate(TransactionDate) = False, DBNull.Value, TransactionDate)
                Rs.Rows(0).Item("IssueDate") = IIf(IsDate(IssueDate) = False, DBNull.Value, IssueDate)
                Rs.Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                ' AlphaSeries, ChgPattern and ChgSubPattern are stored as "" rather than DBNull
                ' when empty.
                Rs.Rows(0).Item("AlphaSeries") = IIf(alphaseries = "", "", alphaseries)
                Rs.Rows(0).Item("InstrumentNumber") = IIf(InstrumentNumber = 0, DBNull.Value, InstrumentNumber)
                Rs.Rows(0).Item("NoOfPages") = IIf(NoOfPages = 0, DBNull.Value, NoOfPages)
                Rs.Rows(0).Item("ProtectionNo") = IIf(ProtectionNo = 0, DBNull.Value, ProtectionNo)
                Rs.Rows(0).Item("subTrCode") = IIf(SUBTRCODE = "", DBNull.Value, SUBTRCODE)
                Rs.Rows(0).Item("Favouring") = IIf(Favouring = "", DBNull.Value, Favouring)
                Rs.Rows(0).Item("BranchName") = IIf(BranchName = "", DBNull.Value, BranchName)
                Rs.Rows(0).Item("Remark1") = IIf(Remark1 = "", DBNull.Value, Remark1)
                Rs.Rows(0).Item("Remark2") = IIf(Remark2 = "", DBNull.Value, Remark2)
                Rs.Rows(0).Item("DraftCode") = IIf(DraftCode = 0, DBNull.Value, DraftCode)
                Rs.Rows(0).Item("Valid") = IIf(Valid = 0, DBNull.Value, Valid)
                Rs.Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                Rs.Rows(0).Item("ReversalOperator") = IIf(ReversalOperator = 0, DBNull.Value, ReversalOperator)
                Rs.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                Rs.Rows(0).Item("ReversalSupervisor") = IIf(ReversalSupervisor = 0, DBNull.Value, ReversalSupervisor)
                Rs.Rows(0).Item("ReversalDate") = IIf(IsDate(ReversalDate) = False, DBNull.Value, ReversalDate)
                Rs.Rows(0).Item("IsReversed") = IIf(IsReversed = 0, 0, Valid)
                ' SysChargesAmount and ChargesAmount are Decimal, so IsDBNull is False and their
                ' values, 0 included, are written as they are.
                Rs.Rows(0).Item("SysChargesAmount") = IIf(IsDBNull(SysChargesAmount), 0, SysChargesAmount)
                Rs.Rows(0).Item("ChargesAmount") = IIf(IsDBNull(ChargesAmount), 0, ChargesAmount)
                Rs.Rows(0).Item("ChgPattern") = IIf(ChgPattern = "", "", ChgPattern)
                Rs.Rows(0).Item("ChgSubPattern") = IIf(ChgSubPattern = "", "", ChgSubPattern)
                Rs.Rows(0).Item("DebitAcNo") = IIf(DebitAcno = 0, DBNull.Value, DebitAcno)
                Rs.Rows(0).Item("LostDate") = IIf(IsDate(LostDate) = False, DBNull.Value, LostDate)
                Rs.Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                Rs.Rows(0).Item("RefNo") = IIf(RefNo = "", DBNull.Value, RefNo)
                Rs.Rows(0).Item("ByBank_Party") = IIf(ByBank_Party = 0, 0, ByBank_Party)
            End If
            ' For new IS_LD and IS_PO entries the status and authorisation flags come straight
            ' from the properties, which are 0 on a new object.
            If OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Or OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Then
                Rs.Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
                Rs.Rows(0).Item("IsReverseAuthorised") = IIf(IsReverseAuthorised = 0, 0, IsReverseAuthorised)
                Rs.Rows(0).Item("isLostDDAuthorised") = IIf(isLostDDAuthorised = 0, 0, isLostDDAuthorised)
                Rs.Rows(0).Item("IsReversed") = IIf(IsReversed = 0, 0, IsReversed)
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Or OperationType = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                Rs.Rows(0).Item("IsReversed") = CShort(1)
            End If
            ' Only these two operations carry service-tax voucher text; other operations leave the
            ' column as loaded.
            If OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Or OperationType = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                ' For TDS processing
                Rs.Rows(0).Item("ServiceTaxVoucherInfo") = IIf(String.IsNullOrEmpty(ServiceTaxVoucherInfo), DBNull.Value, ServiceTaxVoucherInfo)
            End If
            ' RejectEntry affects only the four authorisation operations below; on entries and
            ' reversal entries it changes nothing here.
            If RejectEntry = True Then
                If OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD Or OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Then
                    ' A rejected entry authorisation sets status 9 and leaves isLostDDAuthorised
                    ' as loaded.
                    Rs.Rows(0).Item("status") = 9
                ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Or OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
                    ' A rejected reversal authorisation undoes the reversal entry. The reversed
                    ' flag and status go back to 0, the reversal operator is cleared and
                    ' TrnIndicator returns to the matching entry-authorisation value, overriding
                    ' the value set at the top. For example, RE_Auth_PO with RejectEntry stores
                    ' IS_Auth_PO.
                    Rs.Rows(0).Item("IsReversed") = 0
                    Rs.Rows(0).Item("status") = 0
                    Rs.Rows(0).Item("ReversalOperator") = DBNull.Value
                    If OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Then
                        Rs.Rows(0).Item("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD
                    ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
                        Rs.Rows(0).Item("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO
                    End If
                End If
            Else
                If OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD Or OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Then
                    ' An approved entry records its supervisor only here; Supervisor 0 stores
                    ' DBNull.
                    Rs.Rows(0).Item("isLostDDAuthorised") = CShort(1)
                    Rs.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Or OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
                    ' An approved reversal sets IsReverseAuthorised to 1, copies Status and
                    ' records ReversalSupervisor.
                    Rs.Rows(0).Item("IsReverseAuthorised") = CShort(1)
                    Rs.Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
                    Rs.Rows(0).Item("ReversalSupervisor") = IIf(ReversalSupervisor = 0, DBNull.Value, ReversalSupervisor)
                End If
            End If
            ' Written for every operation, 0 included, unlike the other numeric columns, which
            ' turn 0 into DBNull.
            Rs.Rows(0).Item("CashierAuto") = Me.mvarCashierAuto
            Rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Called from New; it replaces the helper objects the field initializers created, so every
    ''' instance starts with fresh helpers. CashierTrn is not created here.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        Try
            mTrnDailyMtlyTrans = New bDailyTransactions
            mRemitPara = New bRemitParameters
            mPOTrans = New bPayOrderTransactions
            mChargesCal = New bChargeCalc
            mChargeSubPat = New bChargesSubPattern

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Class_Initialize_Renamed", g_modName)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Loads the entry by alpha series and instrument number through dDraftLost, and OperationType
    ''' is passed into the query, so set it before calling. On a hit FillProperties copies the row
    ''' and the result is True. On a miss during RE_Auth_LD or RE_Auth_PO the result depends on the
    ''' IsReversed property this object already holds; any other miss returns the default False.
    ''' </summary>
    Public Function GetRecord(ByVal pAlphaSeries As String, ByVal pInstrumentNo As Int32, ByVal pRemitCancelType As Enums.EnumClass.RemittanceParam, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objDraftLost As Solroza.Banking.CBS.CBSData.dDraftLost
        Try

            objDraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            rsMain = objDraftLost.GetRecord(pAlphaSeries, pInstrumentNo, pRemitCancelType, OperationType, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Or OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
                If IsReversed = 1 Then
                    GetRecord = True
                Else
                    GetRecord = False
                End If
            End If
            objDraftLost = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Like GetRecord, but keyed on alpha series, instrument number and type without an
    ''' OperationType filter. After a hit it stores the branch working date in vWorkingDate and
    ''' gives mTrnDailyMtlyTrans a new instance.
    ''' </summary>
    Public Function GetRecordOnInstNo(ByVal pAlphaSeries As String, ByVal pInstrumentNo As Int32, ByVal pRemitCancelType As Enums.EnumClass.RemittanceParam, Optional ByVal IsReversed As Boolean = False, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objDraftLost As Solroza.Banking.CBS.CBSData.dDraftLost

        Try
            objDraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost

            objDraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            rsMain = objDraftLost.GetRecordOnInstNo(pAlphaSeries, pInstrumentNo, pRemitCancelType, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordOnInstNo = True
                vWorkingDate = FetchWorkingDate(BranchCode)
                If CDate(vWorkingDate) = CDate(IssueDate) Then
                    mTrnDailyMtlyTrans = New bDailyTransactions
                Else
                    mTrnDailyMtlyTrans = New bDailyTransactions
                End If
            Else
                GetRecordOnInstNo = False
            End If
            objDraftLost = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordOnInstNo", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Allocates the next batch number from the branch master: it reads LastRemitTransNo, adds 1,
    ''' saves the new value and returns it. For example, a stored 41 returns 42 and saves 42, and a
    ''' null counter gives 1. It returns -1 when the branch is not found or the update fails.
    ''' </summary>
    Private Function fGetLastRemitTransNo(ByVal pBranchCode As Int32) As Double
        Dim objBranchMaster As bBranchMaster
        Try
            objBranchMaster = New bBranchMaster
            objBranchMaster = New bBranchMaster
            With objBranchMaster
                If .GetRecord(pBranchCode) Then
                    fGetLastRemitTransNo = IIf(IsDBNull(.LastRemitTransNo), 0, .LastRemitTransNo) + 1
                    .LastRemitTransNo = fGetLastRemitTransNo
                    If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                    Else
                        fGetLastRemitTransNo = -1
                    End If
                Else
                    fGetLastRemitTransNo = -1
                End If
            End With
            objBranchMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetLastRemitTransNo", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the entry and applies its side effects in this order: the operator and supervisor
    ''' check, working-date setup, on Insert the row setup and BatchNo allocation, FillRs and the
    ''' dDraftLost write, instrument status marking, and then for pay-order authorisations charge
    ''' posting or a cashier reject. The result is the outcome of the write, or of charge posting
    ''' when that runs.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objDraftLost As Solroza.Banking.CBS.CBSData.dDraftLost
        Dim bcPoStatus As Enums.EnumClass.BCPOStatusEnum
        Try
            InsertUpdateRecord = True

            ' Authorising an entry needs a Supervisor different from Operator_Renamed; equal
            ' values, both 0 included, append two messages and return False before anything is
            ' read or written.
            If OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Or OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD Then
                If Supervisor <> Operator_Renamed Then
                Else
                    ErrorStr = ErrorStr & "Operator and Supervisor cannot be same !" & "|"
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0414") & "|"
                    InsertUpdateRecord = False
                    GoTo ExitProc
                End If
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Or OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Then
                ' Reversal authorisation compares the reversal operator and supervisor instead,
                ' and appends only Msg0414.
                If ReversalSupervisor = ReversalOperator Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0414") & "|"
                    InsertUpdateRecord = False
                    GoTo ExitProc
                End If
            End If

            objDraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            Dim str As String = ""

            ' mTrnDailyMtlyTrans gets a new instance on every path, so the vouchers posted later
            ' start from an empty object.
            vWorkingDate = FetchWorkingDate(BranchCode)
            If Not IsDateNull(IssueDate) AndAlso Not IsDateNull(vWorkingDate) Then
                If CDate(vWorkingDate) = CDate(IssueDate) Then
                    mTrnDailyMtlyTrans = New bDailyTransactions
                Else
                    mTrnDailyMtlyTrans = New bDailyTransactions
                End If
            Else
                mTrnDailyMtlyTrans = New bDailyTransactions
            End If

            ' Insert first looks for a V_PayOrders row for InstrumentNumber with the current
            ' OperationType and reuses it when found; only when none exists is a blank row added
            ' for FillRs. Update mode writes whatever rsMain the last Get call left.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                rsMain = objDraftLost.GetRecord("", InstrumentNumber, Enums.EnumClass.RemittanceParam.V_PayOrders, OperationType, "")
                If rsMain.Rows.Count = 0 Then
                    rsMain.Rows.Add(rsMain.NewRow())
                End If
                ' A failed allocation gives BatchNo -1, which FillRs writes unchanged because only
                ' 0 becomes DBNull.
                BatchNo = fGetLastRemitTransNo(BranchCode)
            End If
            ' Must follow the Insert setup so that Rows(0) exists.
            FillRs()
            InsertUpdateRecord = objDraftLost.InsertUpdateRecord(rsMain)
            ' Maps the operation to the status recorded on the instrument, with an entry and its
            ' authorisation sharing a status. For example, IS_LD and IS_Auth_LD both give IS_LD,
            ' RE_Inst_TT and RE_Auth_LD give RE_b_TT_L, and RE_b_TT_L and RE_Auth_PO give
            ' Revalidated. Any other operation leaves bcPoStatus at its default value.
            If OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Then
                bcPoStatus = Enums.EnumClass.BCPOStatusEnum.IS_PO
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                bcPoStatus = Enums.EnumClass.BCPOStatusEnum.Revalidated
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Then
                bcPoStatus = Enums.EnumClass.BCPOStatusEnum.IS_LD
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Then
                bcPoStatus = Enums.EnumClass.BCPOStatusEnum.RE_b_TT_L
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Then
                bcPoStatus = Enums.EnumClass.BCPOStatusEnum.IS_PO
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
                bcPoStatus = Enums.EnumClass.BCPOStatusEnum.Revalidated
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD Then
                bcPoStatus = Enums.EnumClass.BCPOStatusEnum.IS_LD
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Then
                bcPoStatus = Enums.EnumClass.BCPOStatusEnum.RE_b_TT_L
            End If

            ' Status marking runs whether or not the write succeeded; a failure appends Msg0600 or
            ' Msg0601 but leaves the return value unchanged.
            If Me.DDBCType = Enums.EnumClass.RemittanceParam.III_DDBearerCert Then
                If mTrnDailyMtlyTrans.fMarkDDCanceledRevalue(BranchCode, alphaseries, InstrumentNumber, IssueDate, bcPoStatus, 0, "", Enums.EnumClass.RemittanceParam.III_DDBearerCert, 0) Then
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0600")
                End If
            ElseIf Me.DDBCType = Enums.EnumClass.RemittanceParam.V_PayOrders Then
                If Me.fMarkPOCancelRevalAutho() Then
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0601")
                End If
            End If
            objDraftLost = Nothing
            ' Charges and cashier rejects follow only a successful write, and only for pay-order
            ' authorisations; IS_Auth_LD and RE_Auth_LD finish here.
            If InsertUpdateRecord Then
                If OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Then
                    If RejectEntry = False Then
                        ' Approval posts the issue charge, and its outcome replaces the write
                        ' result as the return value.
                        InsertUpdateRecord = Me.PostAcEntryForStopPayChg(Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue)
                    End If
                    ' A rejection reverses the cashier denomination entry dated TransactionDate;
                    ' the reversal branch below uses ReversalDate instead.
                    If RejectEntry = True And blnUpdateCashier = True And CashierAuto > 0 Then
                        If CashierTrn Is Nothing Then
                            CashierTrn = New bCashierTransactions
                        End If
                        Me.CashierTrn.OnlyDenominationEntry = True
                        Me.CashierTrn.Reject(BranchCode, TransactionDate, 0, CashierAuto, Supervisor, 0)
                    End If
                ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
                    If RejectEntry = False Then
                        ' Reversal approval posts the reversal charge, and its outcome becomes the
                        ' return value.
                        InsertUpdateRecord = Me.PostAcEntryForStopPayChg(Enums.EnumCharges.ChargesEnum.chgStoppaymentReversal)
                    End If
                    If RejectEntry = True And blnUpdateCashier = True And CashierAuto > 0 Then
                        If CashierTrn Is Nothing Then
                            CashierTrn = New bCashierTransactions
                        End If
                        Me.CashierTrn.OnlyDenominationEntry = True
                        Me.CashierTrn.Reject(BranchCode, ReversalDate, 0, CashierAuto, Supervisor, 0)
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
' Failed checks jump here from inside the Try, so the function returns the False assigned just
' before the jump.
ExitProc:
        Exit Function
    End Function

    ''' <summary>
    ''' Checks required fields in a fixed order and stops at the first failure, appending one
    ''' message and returning False. On success it computes the system charge for the stop-payment
    ''' issue charge against DebitAcno and Amount and leaves it in SysCalculatedCharges; the result
    ''' stays True.
    ''' </summary>
    Public Function IsValid(Optional ByVal IsForConstituentBank As Boolean = False, Optional ByVal Cbrcode As Int16 = 0, Optional ByVal CbankCode As Int16 = 0) As Boolean
        Dim objBranchMaster As bBranchMaster
        Dim objConstituentBranch As bConstituentBranch

        Try

            objBranchMaster = New bBranchMaster
            objBranchMaster = New bBranchMaster

            objConstituentBranch = New bConstituentBranch
            objConstituentBranch = New bConstituentBranch

            IsValid = True

            If BranchCode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0602")
                IsValid = False
                GoTo ExitProc
            End If

            ' IS_PO needs DraftCode; IS_LD needs a LostBranchCode that is found either among
            ' constituent branches or in the branch master.
            If OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Then
                If DraftCode = 0.0# Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0603") & "|"

                    IsValid = False
                    GoTo ExitProc
                End If
            ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Then
                If LostBranchCode = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0604")
                    IsValid = False
                    GoTo ExitProc

                Else

                    ' For constituent banks the lookup uses the CbankCode and Cbrcode arguments
                    ' rather than LostBranchCode; with both left at 0 it passes only if a record
                    ' with those keys exists.
                    If IsForConstituentBank Then

                        If objConstituentBranch.GetRecord(CbankCode, Cbrcode) Then

                        Else

                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0604")

                            IsValid = False

                            GoTo ExitProc

                        End If

                    ElseIf objBranchMaster.GetRecord(LostBranchCode) Then

                    Else

                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0604")

                        IsValid = False

                        GoTo ExitProc

                    End If

                End If
            End If

            ' Amount and TransactionDate are required for every operation; IssueDate is required
            ' only for IS_PO and IS_LD.
            If Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0605") & "|"

                IsValid = False
                GoTo ExitProc
            End If
            If IsDateNull(TransactionDate) Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0421") & "|"

                IsValid = False
                GoTo ExitProc
            End If
            If OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Or OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Then
                If IsDateNull(IssueDate) = True Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0606") & "|"
                    IsValid = False
                    GoTo ExitProc
                End If
            End If
            ' Runs for every operation type that reaches here, and always with the issue charge
            ' number.
            If IsValid = True Then
                Me.GetSysCalcCharges(DebitAcno, Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue, Amount, ChgPattern, ChgSubPattern) ''Stop-pay itself shld not be deductible for the CHGs
            End If
            objBranchMaster = Nothing

' Every failed check lands here, and IsValid keeps the False set just before the jump.
ExitProc:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Decides whether a III_DDBearerCert instrument may be marked lost, taking each argument left
    ''' at 0, "" or Nothing from the matching property. Every check runs and each failing one
    ''' appends its message, so ErrorStr can collect several reasons. A duplicate-issued, cancelled
    ''' or validated remit record, or a paid record, makes the result False.
    ''' </summary>
    Private Function fCanDDBeLost(Optional ByVal pBranchId As Integer = 0, Optional ByVal pAlphaNo As String = "", Optional ByVal pInstNo As Integer = 0, Optional ByVal pTrnDate As Object = Nothing) As Boolean
        Dim FromBranchCode As Int32 = 0
        Dim objDDPaid As bDDPaid
        Dim objTrnRemitDetails As bTrnRemitDetails
        Try
            objDDPaid = New bDDPaid
            objTrnRemitDetails = New bTrnRemitDetails
            If pBranchId = 0 Then pBranchId = BranchCode
            If pAlphaNo = "" Then pAlphaNo = alphaseries
            If pInstNo = 0 Then pInstNo = InstrumentNumber
            If IsNothing(pTrnDate) Then pTrnDate = TransactionDate
            objDDPaid = New bDDPaid
            objTrnRemitDetails = New bTrnRemitDetails
            fCanDDBeLost = True
            With objTrnRemitDetails
                If .fGetRecordOnDDPONo(pBranchId, pAlphaNo, pInstNo, pTrnDate, Enums.EnumClass.RemittanceParam.III_DDBearerCert) Then
                    FromBranchCode = .RemBranchCode
                    If .InstrumentStatus = Enums.EnumClass.BCPOStatusEnum.BCPODuplicateIssued Then
                        fCanDDBeLost = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0607") & vbCrLf & GetBusinessMessage(BusinessResource.CommonResource, "Msg0608")
                    End If
                    If .InstrumentStatus = Enums.EnumClass.BCPOStatusEnum.BCPOCancelled Then
                        fCanDDBeLost = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0609") & vbCrLf
                    End If
                    If .InstrumentStatus = Enums.EnumClass.BCPOStatusEnum.BCPOValidated Then
                        fCanDDBeLost = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0610") & vbCrLf

                    End If
                End If
            End With
            ' The paid lookup uses the remitting branch found above, which is 0 when no remit
            ' record matched, together with the alphaseries and InstrumentNumber properties.
            With objDDPaid
                ' Check if DD is already lost
                If .GetRecordForDDNo(FromBranchCode, (alphaseries), (InstrumentNumber), Nothing) Then
                    fCanDDBeLost = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0611") & vbCrLf
                End If
            End With
            objDDPaid = Nothing
            objTrnRemitDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fCanDDBeLost", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Decides whether an instrument can be cancelled, appending a reason for each failed rule; the
    ''' result is False if any rule fails. Arguments left at their defaults come from the
    ''' properties. Checks run in order: pending remit-transaction authorisations, remit detail
    ''' status and branch, an operation summary message, a paid record, then any existing draft-lost
    ''' entry.
    ''' </summary>
    Public Function fIsDDCancalable(Optional ByVal pBranchId As Integer = 0, Optional ByVal pAlphaNo As String = "", Optional ByVal pInstNo As String = "", Optional ByVal pTrnDate As Object = Nothing) As Boolean
        Dim objDDPaid As bDDPaid
        Dim objTrnRemitDetails As bTrnRemitDetails
        Dim objDB_TrnRemit As Solroza.Banking.CBS.CBSData.dRemitTransaction
        Dim objDB_DrafLost As Solroza.Banking.CBS.CBSData.dDraftLost
        Dim FromBranchCode As Int32
        Dim rsDB As DataTable
        Try
            objDDPaid = New bDDPaid
            objTrnRemitDetails = New bTrnRemitDetails
            objDB_DrafLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            objDB_TrnRemit = New Solroza.Banking.CBS.CBSData.dRemitTransaction
            rsDB = New DataTable
            fIsDDCancalable = True
            If pBranchId = 0 Then pBranchId = BranchCode
            If pAlphaNo = "" Then pAlphaNo = alphaseries
            If pInstNo = 0 Then pInstNo = InstrumentNumber
            If IsNothing(pTrnDate) Then pTrnDate = TransactionDate
            objDDPaid = New bDDPaid
            objTrnRemitDetails = New bTrnRemitDetails
            objDB_TrnRemit = New Solroza.Banking.CBS.CBSData.dRemitTransaction
            objDB_DrafLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            With objDB_TrnRemit
                ' Both branches run the same query; for any other OperationType rsDB stays the
                ' empty table created above, so the checks that follow are skipped.
                If Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Or Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Then
                    rsDB = .GetRecord(pBranchId, pAlphaNo, pInstNo, pTrnDate, DDBCType, "")
                ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Or Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                    rsDB = .GetRecord(pBranchId, pAlphaNo, pInstNo, pTrnDate, DDBCType, "")
                End If
                If rsDB.Rows.Count > 0 Then
                    ' Fails when the remit transaction belongs to the same branch as BranchCode.
                    If rsDB.Rows(0)("BranchCode") = BranchCode Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0612") & "|"
                        fIsDDCancalable = False
                    End If
                    With rsDB
                        ' Each flag is tested for DBNull first, because a late-bound comparison
                        ' with DBNull throws InvalidCastException. A TrnType whose authorisation
                        ' flag is not 1 marks an earlier operation still awaiting authorisation,
                        ' and its BatchNo is formatted into the message.
                        If Not IsDBNull(.Rows(0)("TrnType")) Then
                            If Not IsDBNull(.Rows(0)("IsCancelAuthorised")) Then
                                If .Rows(0)("TrnType") = Enums.EnumClass.BCPOStatusEnum.BCPOCancelled And .Rows(0)("IsCancelAuthorised") <> 1 Then
                                    ErrorStr = ErrorStr + String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0613"), .Rows(0)("BatchNo"))
                                    fIsDDCancalable = False
                                End If
                            End If

                            If Not IsDBNull(.Rows(0)("IsRevalidationAuthorised")) Then
                                If .Rows(0)("TrnType") = Enums.EnumClass.BCPOStatusEnum.BCPOValidated And .Rows(0)("IsRevalidationAuthorised") <> 1 Then
                                    ErrorStr = ErrorStr + String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0614"), .Rows(0)("BatchNo"))
                                    fIsDDCancalable = False
                                End If
                            End If

                            If Not IsDBNull(.Rows(0)("IsDuplicateAuthorised")) Then
                                If .Rows(0)("TrnType") = Enums.EnumClass.BCPOStatusEnum.BCPODuplicateIssued And .Rows(0)("IsDuplicateAuthorised") <> 1 Then
                                    ErrorStr = ErrorStr + String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0615"), .Rows(0)("BatchNo"))
                                    fIsDDCancalable = False
                                End If
                            End If
                            If Not IsDBNull(.Rows(0)("IsLostAuthorised")) Then
                                If .Rows(0)("TrnType") = Enums.EnumClass.BCPOStatusEnum.IS_LD And .Rows(0)("IsLostAuthorised") <> 1 Then
                                    ErrorStr = ErrorStr + String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0616"), .Rows(0)("BatchNo"))
                                    fIsDDCancalable = False
                                End If
                            End If
                        End If
                    End With
                End If
            End With

            With objTrnRemitDetails
                ' The remit detail lookup always uses III_DDBearerCert, whatever DDBCType holds.
                If .fGetRecordOnDDPONo(pBranchId, pAlphaNo, pInstNo, pTrnDate, Enums.EnumClass.RemittanceParam.III_DDBearerCert) Then

                    FromBranchCode = .RemBranchCode
                    If .InstrumentStatus = Enums.EnumClass.BCPOStatusEnum.BCPODuplicateIssued Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0607") & vbCrLf
                        fIsDDCancalable = False
                    End If
                    If .InstrumentStatus = Enums.EnumClass.BCPOStatusEnum.BCPOCancelled Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0609") & vbCrLf
                        fIsDDCancalable = False
                    End If
                    If .InstrumentStatus = Enums.EnumClass.BCPOStatusEnum.BCPOValidated Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0610") & vbCrLf
                        fIsDDCancalable = False
                    End If
                    ' A same-branch check, this time against the remit detail record.
                    If .BranchCode = BranchCode Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0617") & vbCrLf
                        fIsDDCancalable = False
                    End If
                Else
                    ' Can't be canceled if not yet issued
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0618") & vbCrLf
                    fIsDDCancalable = False
                End If
            End With

            ' When any rule has failed, one more message naming the attempted operation is added;
            ' other operation types add none.
            If fIsDDCancalable = False Then
                If Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_HO Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0608") & vbCrLf
                ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_TT Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0619") & vbCrLf
                ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0620") & vbCrLf
                ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_DD Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0621") & vbCrLf
                End If
            End If
            With objDDPaid
                ' The paid check converts the instrument number with CInt and keys on the
                ' pBranchId branch.
                If .GetRecordForDDNo(pBranchId, pAlphaNo, CInt(pInstNo), Nothing) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0611") & vbCrLf
                    fIsDDCancalable = False
                End If
            End With
            ' An existing draft-lost entry blocks cancellation, and a DBNull TrnIndicator is
            ' skipped. For example, TrnIndicator RE_b_TT_L appends Msg0625 and the result is
            ' False.
            rsDB = objDB_DrafLost.GetRecordOnInstNo(pAlphaNo, pInstNo, Enums.EnumClass.RemittanceParam.III_DDBearerCert, "")
            If (rsDB.Rows.Count > 0) Then
                If Not IsDBNull(rsDB.Rows(0)("TrnIndicator")) Then
                    If rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_LD Or rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0622") & vbCrLf
                        fIsDDCancalable = False
                    End If
                    If rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_PO Or rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0623") & vbCrLf
                        fIsDDCancalable = False
                    End If
                    If rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0624") & vbCrLf
                        fIsDDCancalable = False
                    End If
                    If rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0625") & vbCrLf
                        fIsDDCancalable = False
                    End If
                End If
            End If
            objDDPaid = Nothing
            objDB_DrafLost = Nothing
            objTrnRemitDetails = Nothing
            objDB_TrnRemit = Nothing
            rsDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsDDCancalable", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Checks whether a draft-lost entry can be reversed, returning at the first failure with a
    ''' single message. The arguments are not defaulted from the properties, so the caller must pass
    ''' pBranchId for the branch comparison.
    ''' </summary>
    Public Function fIsDDReversable(Optional ByVal pBranchId As Integer = 0, Optional ByVal pAlphaNo As String = "", Optional ByVal pInstNo As String = "", Optional ByVal pTrnDate As Object = Nothing) As Boolean
        Dim objDB_DraftLost As Solroza.Banking.CBS.CBSData.dDraftLost
        Dim rsDB As DataTable
        Try
            objDB_DraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            rsDB = New DataTable
            fIsDDReversable = True
            objDB_DraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            rsDB = objDB_DraftLost.GetRecordOnInstNo(pAlphaNo, pInstNo, Enums.EnumClass.RemittanceParam.III_DDBearerCert, "")
            ' With no entry at all, every operation type fails with Msg0626.
            If rsDB.Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0626")
                fIsDDReversable = False
                Exit Function
            End If
            ' Authorisation operations pass without further checks, and so do operation types not
            ' named here.
            If Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Or Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
            ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Or Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                ' A new reversal needs an entry that is not yet reversed, has an authorised lost
                ' entry and was made at pBranchId. For example, IsReversed 0, IsLostDDAuthorised 1
                ' and BranchCode 12 pass with pBranchId 12 and fail with Msg0628 for pBranchId 15.
                If Not IsDBNull(rsDB.Rows(0)("IsReversed")) Then
                    If rsDB.Rows(0)("IsReversed") = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0627")
                        fIsDDReversable = False
                        Exit Function
                    End If
                End If
                ' AndAlso keeps the comparison from running on DBNull, and a null flag counts as
                ' unauthorised, failing with Msg0629.
                If Not IsDBNull(rsDB.Rows(0)("IsLostDDAuthorised")) AndAlso rsDB.Rows(0)("IsLostDDAuthorised") = 1 Then
                    If rsDB.Rows(0)("BranchCode") = pBranchId Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0628")
                        fIsDDReversable = False
                        Exit Function
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0629")
                    fIsDDReversable = False
                    Exit Function
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsDDReversable", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Pay-order counterpart of fIsDDReversable. It reads the V_PayOrders draft-lost entry for
    ''' pInstNo with no alpha series and keeps checking after a failure, so several messages can be
    ''' appended. With no entry at all the result is True.
    ''' </summary>
    Public Function fIsBCReversable(Optional ByVal pBranchId As Integer = 0, Optional ByVal pInstNo As String = "", Optional ByVal pTrnDate As Object = Nothing) As Boolean

        Dim objDB_DraftLost As Solroza.Banking.CBS.CBSData.dDraftLost
        Dim rsDB As DataTable
        Try
            objDB_DraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            rsDB = New DataTable
            objDB_DraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            rsDB = objDB_DraftLost.GetRecord("", pInstNo, Enums.EnumClass.RemittanceParam.V_PayOrders, OperationType, "")
            rsDB = objDB_DraftLost.GetRecordOnInstNo("", pInstNo, Enums.EnumClass.RemittanceParam.V_PayOrders, "")
            fIsBCReversable = True


            If rsDB.Rows.Count = 0 Then
                GoTo ExitProc
            End If
            If Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Or Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
            ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Or Me.OperationType = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then

                ' Val(field & "") turns DBNull into "" and then 0, so null columns count as No
                ' without an IsDBNull test. An entry that is already reversed fails with a message
                ' chosen by TrnIndicator: RE_b_TT_L, RE_Inst_TT or any other.
                If Val(rsDB.Rows(0)("IsReversed") & "") = EnumClass.YesNoEnum.Yes Then
                    If Val(rsDB.Rows(0)("TrnIndicator") & "") = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0630")
                        fIsBCReversable = False
                    ElseIf Val(rsDB.Rows(0)("TrnIndicator") & "") = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0631")
                        fIsBCReversable = False
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0632")
                        fIsBCReversable = False
                    End If
                End If
                ' An authorised entry must belong to pBranchId; an unauthorised one fails only
                ' when its TrnIndicator is IS_LD or IS_PO, and otherwise passes.
                If Val(rsDB.Rows(0)("IsLostDDAuthorised") & "") = EnumClass.YesNoEnum.Yes Then
                    If Val(rsDB.Rows(0)("BranchCode") & "") = pBranchId Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0628")
                        fIsBCReversable = False
                    End If
                Else
                    If Val(rsDB.Rows(0)("TrnIndicator") & "") = Enums.EnumClass.RemitTransOperationType.IS_LD Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0629")
                        fIsBCReversable = False
                    ElseIf Val(rsDB.Rows(0)("TrnIndicator") & "") = Enums.EnumClass.RemitTransOperationType.IS_PO Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0633")
                        fIsBCReversable = False
                    End If
                End If
            End If
ExitProc:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsBCReversable", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Cancellation check for a V_PayOrders instrument, with arguments defaulted from the
    ''' properties. Every rule runs and each failure appends a reason: pending authorisations in the
    ''' remit transaction, the pay order's status and branch, an operation summary message and an
    ''' existing draft-lost entry.
    ''' </summary>
    Public Function fIsBCPOCancalable(Optional ByVal pBranchId As Integer = 0, Optional ByVal pBCAcNo As Double = 0.0#, Optional ByVal pInstNo As String = "", Optional ByVal pTrnDate As Object = Nothing) As Boolean
        Dim objPayOrderTransactions As bPayOrderTransactions
        Dim objDB_TrnRemit As Solroza.Banking.CBS.CBSData.dRemitTransaction
        Dim objDB_DraftLost As Solroza.Banking.CBS.CBSData.dDraftLost
        Dim rsDB As DataTable
        Try
            objPayOrderTransactions = New bPayOrderTransactions
            rsDB = New DataTable
            If pBranchId = 0 Then pBranchId = BranchCode
            If pInstNo = 0 Then pInstNo = InstrumentNumber
            If IsDateNull(pTrnDate) Then pTrnDate = TransactionDate
            objPayOrderTransactions = New bPayOrderTransactions
            objDB_TrnRemit = New Solroza.Banking.CBS.CBSData.dRemitTransaction
            objDB_DraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            fIsBCPOCancalable = True
            With objDB_TrnRemit
                rsDB = .GetRecord(pBranchId, "", pInstNo, pTrnDate, Enums.EnumClass.RemittanceParam.V_PayOrders, "")
                ' Guards against the data layer returning Nothing before the rows are counted.
                If IsNothing(rsDB) = False Then
                    If rsDB.Rows.Count <> 0 Then
                        If rsDB.Rows(0)("BranchCode") = BranchCode Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0617") & vbCrLf
                            fIsBCPOCancalable = False
                        End If
                        With rsDB
                            If Not IsDBNull(.Rows(0)("TrnType")) Then
                                If Not IsDBNull(.Rows(0)("IsCancelAuthorised")) Then
                                    If .Rows(0)("TrnType") = Enums.EnumClass.BCPOStatusEnum.BCPOCancelled And .Rows(0)("IsCancelAuthorised") <> 1 Then
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0613"), .Rows(0)("BatchNo")) & vbCrLf
                                        fIsBCPOCancalable = False
                                    End If
                                End If
                                If Not IsDBNull(.Rows(0)("IsRevalidationAuthorised")) Then
                                    If .Rows(0)("TrnType") = Enums.EnumClass.BCPOStatusEnum.BCPOValidated And .Rows(0)("IsRevalidationAuthorised") <> 1 Then
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0614"), .Rows(0)("BatchNo")) & vbCrLf
                                        fIsBCPOCancalable = False
                                    End If
                                End If
                                If Not IsDBNull(.Rows(0)("IsDuplicateAuthorised")) Then
                                    If .Rows(0)("TrnType") = Enums.EnumClass.BCPOStatusEnum.BCPODuplicateIssued And .Rows(0)("IsDuplicateAuthorised") <> 1 Then
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0615"), .Rows(0)("BatchNo")) & vbCrLf
                                        fIsBCPOCancalable = False
                                    End If
                                End If
                                If Not IsDBNull(.Rows(0)("IsLostAuthorised")) Then
                                    If .Rows(0)("TrnType") = Enums.EnumClass.BCPOStatusEnum.IS_LD And .Rows(0)("IsLostAuthorised") <> 1 Then
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0616"), .Rows(0)("BatchNo")) & vbCrLf
                                        fIsBCPOCancalable = False
                                    End If
                                End If
                            End If
                        End With
                    End If
                End If
            End With
            With objPayOrderTransactions
                If .GetRecordForTrans(pBranchId, pBCAcNo, pTrnDate, pInstNo) Then
                    ' PAID, BCPOCancelled, IS_PO and Revalidated each block cancellation with
                    ' their own message; other statuses pass this step.
                    If .Status = Enums.EnumClass.BCPOStatusEnum.PAID Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0634") & vbCrLf
                        fIsBCPOCancalable = False
                    ElseIf .Status = Enums.EnumClass.BCPOStatusEnum.BCPOCancelled Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0635") & vbCrLf
                        fIsBCPOCancalable = False
                    ElseIf .Status = Enums.EnumClass.BCPOStatusEnum.IS_PO Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0636") & vbCrLf
                        fIsBCPOCancalable = False
                    ElseIf .Status = Enums.EnumClass.BCPOStatusEnum.Revalidated Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0609") & vbCrLf
                        fIsBCPOCancalable = False
                    End If
                    If .BranchCode = BranchCode Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0617") & vbCrLf
                        fIsBCPOCancalable = False
                    End If

                    ' The operation summary message is added only when the pay order was found; a
                    ' missing pay order gets only Msg0638 at this step.
                    If fIsBCPOCancalable = False Then
                        If Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_HO Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0608") & vbCrLf
                        ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_TT Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0619") & vbCrLf
                        ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0637") & vbCrLf
                        ElseIf Me.OperationType = Enums.EnumClass.RemitTransOperationType.IS_DD Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0621") & vbCrLf
                        End If
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0638") & vbCrLf
                    fIsBCPOCancalable = False
                End If

            End With
            ' As in fIsDDCancalable, an existing draft-lost entry blocks the cancel; for example,
            ' TrnIndicator IS_Auth_PO appends Msg0623.
            rsDB = objDB_DraftLost.GetRecordOnInstNo("", pInstNo, Enums.EnumClass.RemittanceParam.V_PayOrders, "")
            If Not IsNothing(rsDB) Then
                If rsDB.Rows.Count <> 0 Then
                    If rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_LD Or rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0622") & vbCrLf
                        fIsBCPOCancalable = False
                    End If
                    If rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_PO Or rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0623") & vbCrLf
                        fIsBCPOCancalable = False
                    End If
                    If rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0624") & vbCrLf
                        fIsBCPOCancalable = False
                    End If
                    If rsDB.Rows(0)("TrnIndicator") = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0625") & vbCrLf
                        fIsBCPOCancalable = False
                    End If
                End If
            End If
            objPayOrderTransactions = Nothing
            objDB_TrnRemit = Nothing
            rsDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsBCPOCancalable", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the entry for a branch and batch number, then loads the instrument behind it into the
    ''' new mTrnDailyMtlyTrans. III_DDBearerCert entries load remit details by alpha series, number
    ''' and issue date, and V_PayOrders entries load the pay order by DraftCode, issue date and
    ''' number. When nothing is found it appends Msg0639 and returns False.
    ''' </summary>
    Public Function GetRecordOnBatch(ByVal pBranchCode As Int32, ByVal pBatchNo As Int32, ByVal pDDBCType As Enums.EnumClass.RemittanceParam) As Boolean
        Dim objDraftLost As Solroza.Banking.CBS.CBSData.dDraftLost
        Dim vtrnremit As Decimal = 0
        Try
            GetRecordOnBatch = True
            objDraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            objDraftLost = New Solroza.Banking.CBS.CBSData.dDraftLost
            ' The working date is fetched before the lookup and kept in vWorkingDate.
            vWorkingDate = FetchWorkingDate(pBranchCode)
            rsMain = objDraftLost.GetRecordOnBatch(pBranchCode, pBatchNo, pDDBCType, "")
            If rsMain.Rows.Count <> 0 Then
                ' DDBCType comes from the argument because no column of the row fills it, and it
                ' must be set before the branch on it below.
                DDBCType = pDDBCType
                FillProperties()
                If CDate(vWorkingDate) = CDate(IssueDate) Then
                    mTrnDailyMtlyTrans = New bDailyTransactions
                Else
                    mTrnDailyMtlyTrans = New bDailyTransactions
                End If
                If DDBCType = Enums.EnumClass.RemittanceParam.III_DDBearerCert Then
                    mTrnDailyMtlyTrans.RemitDetails.GetRecordByAlphaNumDate(Enums.EnumClass.RemittanceParam.III_DDBearerCert, alphaseries, InstrumentNumber, IssueDate, vtrnremit)
                ElseIf DDBCType = Enums.EnumClass.RemittanceParam.V_PayOrders Then
                    mTrnDailyMtlyTrans.PayOrderDetails.GetRecordForTrans(pBranchCode, DraftCode, IssueDate, InstrumentNumber)
                End If
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0639") & vbCrLf
                GetRecordOnBatch = False
                GoTo ExitProc
            End If
            objDraftLost = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordOnBatch", g_modName)
        End Try
ExitProc:

    End Function

    ''' <summary>
    ''' Writes the pay-order status for the current operation, then records the matching instrument
    ''' status through mTrnDailyMtlyTrans, keyed by the pay order's Auto_Renamed. It returns True,
    ''' changing nothing, when the pay order is not found, and False only when the pay-order update
    ''' fails.
    ''' </summary>
    Private Function fMarkPOCancelRevalAutho() As Boolean
        Dim bcPoStatus As Enums.EnumClass.BCPOStatusEnum
        Try
            fMarkPOCancelRevalAutho = True

            ' The pay order is found by BranchCode, DraftCode, IssueDate and InstrumentNumber, so
            ' all four must already be loaded.
            If mPOTrans.GetRecordForTrans(BranchCode, DraftCode, IssueDate, InstrumentNumber) Then

                With mPOTrans
                    If OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Then
                        .Status = Enums.EnumClass.BCPOStatusEnum.BCPOCancelled
                        .Status = Enums.EnumClass.BCPOStatusEnum.IS_PO
                    ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Then
                        If RejectEntry = True Then
                            .Status = Enums.EnumClass.BCPOStatusEnum.Payment_Stopped
                        Else
                            .Status = Enums.EnumClass.BCPOStatusEnum.IS_PO
                        End If
                    ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Then
                        .Status = Enums.EnumClass.BCPOStatusEnum.IS_LD
                    ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD Then
                        If RejectEntry = True Then
                            .Status = Enums.EnumClass.BCPOStatusEnum.Payment_Stopped
                        Else
                            .Status = Enums.EnumClass.BCPOStatusEnum.IS_LD
                        End If
                    ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Then
                        If RejectEntry = True Then
                            .Status = Enums.EnumClass.BCPOStatusEnum.IS_LD
                        Else
                            .Status = Enums.EnumClass.BCPOStatusEnum.RE_b_TT_L
                        End If
                    ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
                        If RejectEntry = True Then
                            .Status = Enums.EnumClass.BCPOStatusEnum.IS_PO
                        Else
                            .Status = Enums.EnumClass.BCPOStatusEnum.Revalidated
                        End If
                    End If

                    If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then

                        ' Uses the same operation-to-status mapping as InsertUpdateRecord, and the
                        ' outcome of the status call does not change the return value.
                        If OperationType = Enums.EnumClass.RemitTransOperationType.IS_PO Then
                            bcPoStatus = Enums.EnumClass.BCPOStatusEnum.IS_PO

                        ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_b_TT_L Then

                            bcPoStatus = Enums.EnumClass.BCPOStatusEnum.Revalidated

                        ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_LD Then
                            bcPoStatus = Enums.EnumClass.BCPOStatusEnum.IS_LD
                        ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Inst_TT Then
                            bcPoStatus = Enums.EnumClass.BCPOStatusEnum.RE_b_TT_L
                        ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_PO Then
                            bcPoStatus = Enums.EnumClass.BCPOStatusEnum.IS_PO
                        ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_PO Then
                            bcPoStatus = Enums.EnumClass.BCPOStatusEnum.Revalidated
                        ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.IS_Auth_LD Then
                            bcPoStatus = Enums.EnumClass.BCPOStatusEnum.IS_LD
                        ElseIf OperationType = Enums.EnumClass.RemitTransOperationType.RE_Auth_LD Then
                            bcPoStatus = Enums.EnumClass.BCPOStatusEnum.RE_b_TT_L
                        End If
                        mTrnDailyMtlyTrans.fMarkDDCanceledRevalue(BranchCode, "", InstrumentNumber, IssueDate, bcPoStatus, 0, "", Enums.EnumClass.RemittanceParam.V_PayOrders, .Auto_Renamed)
                    Else
                        ErrorStr = ErrorStr & "Cound not mark Org. BC/PO as Paid "
                        fMarkPOCancelRevalAutho = False
                    End If
                End With

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkPOCancelRevalAutho", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Asks mChargesCal for the run-time charge for an account, charge number, pattern and
    ''' sub-pattern, passing pDraftAmount for both amount arguments. It stores the charge in
    ''' SysCalculatedCharges and returns it. It is called from IsValid before saving and again after
    ''' charges are posted.
    ''' </summary>
    Public Function GetSysCalcCharges(ByVal pAcNo As Double, ByVal pChargesNo As Enums.EnumCharges.ChargesEnum, ByVal pDraftAmount As Decimal, ByVal pChgPattern As String, ByVal pChgSubPattern As String) As Decimal
        Dim plFolio As Integer
        Dim pRetFolio As Double
        Dim pFolioCharges As Decimal
        Dim pReturnedval2 As Object
        Try

            If pAcNo = 0 Then
                'deduct from current branch
                plFolio = BranchCode
            Else
                plFolio = Val(Mid(CStr(pAcNo), 1, 4))
            End If
            pReturnedval2 = FetchWorkingDate(0)
            pFolioCharges = mChargesCal.GetRunTimeChgForPatternSubPattern(pAcNo, pChargesNo, pChgPattern, pChgSubPattern, pRetFolio, pDraftAmount, pDraftAmount, 0, False, False, 0, 0, "", "", 0, False, 0, 0)
            SysCalculatedCharges = pFolioCharges
            GetSysCalcCharges = pFolioCharges

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSysCalcCharges", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Posts the charge as two vouchers on mTrnDailyMtlyTrans: a credit of ChargesAmount to the
    ''' charge income account for DebitAcno, then a debit of the same amount to DebitAcno. When
    ''' ChargesAmount is not positive or no income account is found, nothing is posted and the
    ''' result is True; DebitAcno 0 always ends that way because the account lookup is skipped.
    ''' </summary>
    Private Function PostAcEntryForStopPayChg(ByVal pChgNo As Enums.EnumCharges.ChargesEnum) As Boolean
        Dim lChgAc As Double
        Try
            PostAcEntryForStopPayChg = True

            lChgAc = 0
            If DebitAcno = 0 Then
            Else
                ' GetPlAcNoForChg chooses the income account for this charge number and debit
                ' account, and 0 means none was found.
                lChgAc = mChargesCal.GetPlAcNoForChg(pChgNo, DebitAcno, 0)
            End If

            If ChargesAmount > 0 And lChgAc <> 0.0# Then
                ' Both vouchers reuse the same object, so every field is set again for the debit
                ' leg, and TrnAuto read after each insert belongs to that voucher.
                With mTrnDailyMtlyTrans

                    .AcNo = lChgAc
                    .DepositNumber = 0
                    .Particulars = "Charges Against StopPayment of DD "
                    .Amount = ChargesAmount
                    ' The voucher date is the branch working date, not TransactionDate.
                    .TrnDate = FetchWorkingDate(BranchCode)
                    .TrnType = Enums.EnumClass.TransactionTypeEnum.Credit
                    If DebitAcno = 0 Then
                        .CrDr = Enums.EnumClass.TransactionNatureEnum.Cash
                    Else
                        .CrDr = Enums.EnumClass.TransactionNatureEnum.Transfer
                    End If
                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.DailyTransactions
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.NormalTJV
                    .BranchCode = BranchCode
                    .OperatorID = Operator_Renamed
                    ' EntryTime takes only the time of day, while AuthorisationTime takes the full
                    ' current date and time.
                    .EntryTime = TimeOfDay
                    .AuthorisationTime = Now
                    .Authorised = EnumClass.YesNoEnum.Yes
                    .SystemGenerated = EnumClass.YesNoEnum.Yes
                    .DenominationFlag = vcYesFlag
                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.tpAutoCharges
                    .ServiceTaxVoucherInfo = ServiceTaxVoucherInfo
                    If .IsValid Then
                        If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) Then
                            ' For example, TrnAuto 501 on account 10200001 for 150 as a credit
                            ' appends "501 : 10200001   150Cr|".
                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < Enums.EnumClass.TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                        Else
                            PostAcEntryForStopPayChg = False
                            GoTo ExitProc
                        End If

                        If DebitAcno = 0 Then
                        Else
                            .AcNo = DebitAcno
                            .DepositNumber = 0
                            .CrDr = Enums.EnumClass.TransactionNatureEnum.TransferDebit
                            If pChgNo = Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue Then
                                .Particulars = "Charges Against StopPayment of DD "
                            Else
                                .Particulars = "Charges Against StopPayment Reversal of DD "
                            End If

                            .Amount = ChargesAmount
                            .TrnDate = FetchWorkingDate(BranchCode)
                            .TrnType = Enums.EnumClass.TransactionTypeEnum.Debit
                            .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.DailyTransactions
                            .VoucherType = Enums.EnumClass.VoucherTypesEnum.NormalTJV
                            .BranchCode = BranchCode
                            .OperatorID = Operator_Renamed
                            .EntryTime = TimeOfDay
                            .AuthorisationTime = Now
                            .Authorised = EnumClass.YesNoEnum.Yes
                            .SystemGenerated = EnumClass.YesNoEnum.Yes
                            .DenominationFlag = vcYesFlag
                            .TrnProcessType = Enums.EnumClass.TransProcessEnum.tpAutoCharges
                            ' Service-tax text goes only on the credit leg.
                            .ServiceTaxVoucherInfo = ""
                            If .IsValid Then
                                If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) Then
                                    strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < Enums.EnumClass.TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                Else
                                    ErrorStr = ErrorStr & .ErrorStr
                                    PostAcEntryForStopPayChg = False
                                    GoTo ExitProc
                                End If
                            Else
                                ErrorStr = ErrorStr & .ErrorStr
                                PostAcEntryForStopPayChg = False
                                GoTo ExitProc
                            End If
                        End If
                    Else
                        ' A validation failure on the credit leg returns False before any voucher
                        ' is written, with the voucher's messages appended.
                        ErrorStr = ErrorStr & .ErrorStr
                        PostAcEntryForStopPayChg = False
                        GoTo ExitProc
                    End If
                    ' After both legs succeed, the system charge is recomputed against Amount, and
                    ' the system and actual charges are recorded; the object now holds the debit
                    ' leg, so its date, TrnAuto, CrDr and particulars are the debit voucher's.
                    If Not PostAcEntryForStopPayChg = False Then
                        SysCalculatedCharges = Me.GetSysCalcCharges(DebitAcno, pChgNo, Me.Amount, ChgPattern, ChgSubPattern)
                        AddRecToIncomeLekage(2, BranchCode, .TrnDate, .TrnAuto, DebitAcno, lChgAc, .CrDr, .Particulars, CInt(pChgNo), ChgPattern, ChgSubPattern, SysCalculatedCharges, ChargesAmount, Me.Amount, 0)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostAcEntryForStopPayChg", g_modName)
        End Try
ExitProc:
    End Function
    ''' <summary>
    ''' Returns the description that bChargesSubPattern holds for ChgPattern and ChgSubPattern, or
    ''' vbNullString when no record matches; the ChargesDesc getter calls it.
    ''' </summary>
    Private Function getChargesDesc(Optional ByVal pChgPattern As String = "", Optional ByVal pChgSubPattern As String = "") As String
        Dim objChargesSubPattern As bChargesSubPattern
        Try
            objChargesSubPattern = New bChargesSubPattern
            objChargesSubPattern = New bChargesSubPattern
            If Trim(pChgPattern) = "" Then
                pChgPattern = ChgPattern()
            End If
            If Trim(pChgSubPattern) = "" Then
                pChgSubPattern = ChgSubPattern()
            End If
            If objChargesSubPattern.GetRecord(ChgPattern, ChgSubPattern, Nothing) = True Then
                getChargesDesc = objChargesSubPattern.Description
            Else
                getChargesDesc = vbNullString
                Exit Function
            End If
            objChargesSubPattern = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getChargesDesc", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the constituent-branch rows for the two keys, or Nothing when there are none. The
    ''' rows are loaded into rsMain, replacing any instrument row held there, so reload the entry
    ''' with a Get method before FillRs or an Update through InsertUpdateRecord.
    ''' </summary>
    Function GetBranchName(ByVal PrimKey As Int16, ByVal mbranchcode As Int16) As DataTable
        Dim objConstituentBranch As Solroza.Banking.CBS.CBSData.dConstituentBranch
        Try
            objConstituentBranch = New Solroza.Banking.CBS.CBSData.dConstituentBranch
            rsMain = objConstituentBranch.GetRecord(PrimKey, mbranchcode)
            ' Rows.Count is converted to Boolean, so any non-zero count counts as found.
            If rsMain.Rows.Count Then
                GetBranchName = rsMain
            Else
                GoTo ExitProc
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchList", g_modName)
        Finally
            objConstituentBranch = Nothing
        End Try
ExitProc:
    End Function
End Class
