' Holds one remittance batch of bills, saves it through the data-layer remittance object and moves
' each bill through its remittance states. A caller sets OperationType and the properties, or
' loads them with GetRecord, then calls IsValid and then InsertUpdateRecord. InsertUpdateRecord
' builds the shared table rsMain one row per bill through FillRs, from the detail collection
' vColRemtBatch, and saves it. It then calls fMarkICCRecAuthorised or fMarkICCIBCRecRevoke to
' update the matching bicc or bibc bill records. FillProperties and FillRs convert between table
' columns and private fields, mapping DBNull to 0 or "" and back. ErrorStr collects
' pipe-terminated messages from every step.
Option Explicit On
Imports System.Data
Imports Solroza.Banking.CBS.Enums

Partial Public Class bICCRemittance
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch block below, so a rethrown error
    ''' names both this class and the failing method.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bICCRemittance"

    ''' <summary>
    ''' Shared branch lookup: InsertUpdateRecord uses it to confirm BranchCode exists and to read
    ''' the branch working date.
    ''' </summary>
    Public mBranchMaster As New bBranchMaster
    Public mClearingBank As New bClearingBanks
    Public mClaeringBranch As New bClearingBranches
    ''' <summary>
    ''' Bill-type lookup used in single-bill mode (ReceiveBy = 2): GetRecord(BillType) supplies
    ''' BaseType for the bill being remitted.
    ''' </summary>
    Public mBillsCtrl As New bBillsControl
    ''' <summary>
    ''' Detail items of the batch being entered or authorised. It is the source of rows and of the
    ''' ReceiveAmount total in InsertUpdateRecord, and the list of bills that fMarkICCRecAuthorised
    ''' updates.
    ''' </summary>
    Public vColRemtBatch As New bICCRemDtlCol
    ''' <summary>
    ''' Detail items as loaded by GetRecord, kept apart from vColRemtBatch; fMarkICCIBCRecRevoke
    ''' walks this copy to unmark the stored bills on revoke.
    ''' </summary>
    Public vColOrgBatch As New bICCRemDtlCol
    'Variables
    Private mvarBatchNo As Integer
    ''' <summary>
    ''' Compared with the vcRec constants 0 to 3 in IsValid; the literal 2 also switches on
    ''' single-bill handling in FillProperties, IsValid and InsertUpdateRecord.
    ''' </summary>
    Private mvarReceiveBy As Short
    ''' <summary>
    ''' Dates are held as Object so they can carry DBNull.Value for "no date", which FillRs tests
    ''' with IsDateNull.
    ''' </summary>
    Private mvarReceiveDate As Object
    Private mvarctype As String
    Private mvarBranchCode As Integer 'local copy
    Private mvarBillType As Integer 'local copy
    Private mvarbillyear As Short
    Private mvarNumber As Integer 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarCommission As Decimal 'local copy
    Private mvarPostage As Decimal 'local copy
    Private mvarExchange As Decimal 'local copy
    Private mvarRebate As Decimal 'local copy
    Private mvarODInterest As Decimal 'local copy
    Private mvarCreditAmount As Decimal 'local copy
    Private mvarreturned As Short 'local copy
    Private mvarFavouring As String 'local copy
    Private mvarBankName As String 'local copy
    Private mvarsendbranchcode As Integer 'local copy
    Private mvarsendbranchname As String 'local copy
    Private mvarschedulenumber As Integer 'local copy
    Private mvarScheduleType As String 'local copy
    Private mvarSubTrnCode As String 'local copy
    Private mvarAdviceDate As Object 'local copy
    ''' <summary>
    ''' 0 means no account chosen; FillRs stores 0 as NULL, and sSetGLACNO replaces 0 with the head
    ''' office account before validation.
    ''' </summary>
    Private mvarGLAccount As Double 'local copy
    ''' <summary>
    ''' Not trusted from the caller: InsertUpdateRecord overwrites it with the sum of detail credit
    ''' amounts, or with Amount in single-bill mode.
    ''' </summary>
    Private mvarReceiveAmount As Decimal 'local copy
    Private mvarClgBankCode As Integer 'local copy
    Private mvarClgBranchCode As Integer 'local copy
    Private mvarClearingtype As String 'local copy
    Private mvarChequeNumber As Integer 'local copy
    Private mvarChequeDate As Object 'local copy
    Private mvarParticulars As String 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarrealised As Short 'local copy
    Private mvarrealisedate As Object 'local copy
    Private mvarreceiveauthorised As Short 'local copy
    Private mvarBaseType As Short 'local copy
    Private mvarreceiveoperator As Integer 'local copy
    Private mvarreceiveauthoriseoperator As Integer 'local copy
    Private mvarremittanceentrynode As Short 'local copy
    Private mvarremittanceauthorisenode As Short 'local copy
    Private mvarCommissionPattern As Integer
    Private mVarPostagePattern As Integer
    ''' <summary>
    ''' When 1, an Insert keeps the caller's BatchNo instead of reserving a new number; also passed
    ''' on to fPostAcEntriesOnAutho.
    ''' </summary>
    Private mVarIsMultipleEntry As Short
    Private mVarFormCReceived As Short
    Private mvarAdviceNumber As Integer

    ''' <summary>
    ''' The batch table, one row per bill, shared by FillProperties, FillRs, GetRecord and
    ''' InsertUpdateRecord. It starts with no columns until a data-layer GetRecord replaces it.
    ''' </summary>
    Private rsMain As New DataTable 'local copy
    'local variable(s) to hold property value(s)
    Private mvarOperationType As EnumClass.ICCRemittanceOperationType
    Public Property OperationType() As EnumClass.ICCRemittanceOperationType
        Get
            OperationType = mvarOperationType
        End Get
        Set(ByVal value As EnumClass.ICCRemittanceOperationType)
            mvarOperationType = value
        End Set
    End Property
    Public Property BatchNo() As Integer
        Get
            BatchNo = mvarBatchNo
        End Get
        Set(ByVal Value As Integer)
            mvarBatchNo = Value
        End Set
    End Property
    Public Property ReceiveBy() As Short
        Get
            ReceiveBy = mvarReceiveBy
        End Get
        Set(ByVal Value As Short)
            mvarReceiveBy = Value
        End Set
    End Property
    Public Property ReceiveDate() As Object
        Get
            ReceiveDate = mvarReceiveDate
        End Get
        Set(ByVal Value As Object)
            mvarReceiveDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Backs the ctype column; FillRs saves an empty value as "ICC".
    ''' </summary>
    Public Property cType_Renamed() As String
        Get
            cType_Renamed = mvarctype
        End Get
        Set(ByVal Value As String)
            mvarctype = Value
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
    Public Property BillType() As Integer
        Get
            BillType = mvarBillType
        End Get
        Set(ByVal Value As Integer)
            mvarBillType = Value
        End Set
    End Property
    Public Property billyear() As Short
        Get
            billyear = mvarbillyear
        End Get
        Set(ByVal Value As Short)
            mvarbillyear = Value
        End Set
    End Property
    Public Property Number() As Integer
        Get
            Number = mvarNumber
        End Get
        Set(ByVal Value As Integer)
            mvarNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' Amount, Commission, Postage, Exchange, Rebate, ODInterest and CreditAmount are per-bill
    ''' values. For multi-bill entries InsertUpdateRecord overwrites them from each detail item in
    ''' turn, so after a save they hold the last item's values.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property
    Public Property Commission() As Decimal
        Get
            Commission = mvarCommission
        End Get
        Set(ByVal Value As Decimal)
            mvarCommission = Value
        End Set
    End Property
    Public Property Postage() As Decimal
        Get
            Postage = mvarPostage
        End Get
        Set(ByVal Value As Decimal)
            mvarPostage = Value
        End Set
    End Property
    Public Property Exchange() As Decimal
        Get
            Exchange = mvarExchange
        End Get
        Set(ByVal Value As Decimal)
            mvarExchange = Value
        End Set
    End Property
    Public Property Rebate() As Decimal
        Get
            Rebate = mvarRebate
        End Get
        Set(ByVal Value As Decimal)
            mvarRebate = Value
        End Set
    End Property
    Public Property ODInterest() As Decimal
        Get
            ODInterest = mvarODInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarODInterest = Value
        End Set
    End Property
    Public Property CreditAmount() As Decimal
        Get
            CreditAmount = mvarCreditAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditAmount = Value
        End Set
    End Property
    Public Property returned() As Short
        Get
            returned = mvarreturned
        End Get
        Set(ByVal Value As Short)
            mvarreturned = Value
        End Set
    End Property
    Public Property Favouring() As String
        Get
            Favouring = mvarFavouring
        End Get
        Set(ByVal Value As String)
            mvarFavouring = Value
        End Set
    End Property
    Public Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
        Set(ByVal Value As String)
            mvarBankName = Value
        End Set
    End Property
    Public Property sendbranchcode() As Integer
        Get
            sendbranchcode = mvarsendbranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarsendbranchcode = Value
        End Set
    End Property
    Public Property sendbranchname() As String
        Get
            sendbranchname = mvarsendbranchname
        End Get
        Set(ByVal Value As String)
            mvarsendbranchname = Value
        End Set
    End Property
    Public Property schedulenumber() As Integer
        Get
            schedulenumber = mvarschedulenumber
        End Get
        Set(ByVal Value As Integer)
            mvarschedulenumber = Value
        End Set
    End Property
    Public Property ScheduleType() As String
        Get
            ScheduleType = mvarScheduleType
        End Get
        Set(ByVal Value As String)
            mvarScheduleType = Value
        End Set
    End Property
    Public Property SubTrnCode() As String
        Get
            SubTrnCode = mvarSubTrnCode
        End Get
        Set(ByVal Value As String)
            mvarSubTrnCode = Value
        End Set
    End Property
    Public Property AdviceDate() As Object
        Get
            AdviceDate = mvarAdviceDate
        End Get
        Set(ByVal Value As Object)
            mvarAdviceDate = Value
        End Set
    End Property
    Public Property GLAccount() As Double
        Get
            GLAccount = mvarGLAccount
        End Get
        Set(ByVal Value As Double)
            mvarGLAccount = Value
        End Set
    End Property
    Public Property ReceiveAmount() As Decimal
        Get
            ReceiveAmount = mvarReceiveAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarReceiveAmount = Value
        End Set
    End Property
    Public Property ClgBankCode() As Integer
        Get
            ClgBankCode = mvarClgBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarClgBankCode = Value
        End Set
    End Property
    Public Property ClgBranchCode() As Integer
        Get
            ClgBranchCode = mvarClgBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarClgBranchCode = Value
        End Set
    End Property
    Public Property ClearingType() As String
        Get
            ClearingType = mvarClearingtype
        End Get
        Set(ByVal Value As String)
            mvarClearingtype = Value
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
    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarChequeDate = Value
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
    ''' <summary>
    ''' Written to the operator column only for Add and Revoke; Supervisor is written only for
    ''' Authorise, and both are copied to bill records by fMarkICCRecAuthorised.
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
    Public Property realised() As Short
        Get
            realised = mvarrealised
        End Get
        Set(ByVal Value As Short)
            mvarrealised = Value
        End Set
    End Property
    Public Property realisedate() As Object
        Get
            realisedate = mvarrealisedate
        End Get
        Set(ByVal Value As Object)
            mvarrealisedate = Value
        End Set
    End Property
    Public Property receiveauthorised() As Short
        Get
            receiveauthorised = mvarreceiveauthorised
        End Get
        Set(ByVal Value As Short)
            mvarreceiveauthorised = Value
        End Set
    End Property
    Public Property BaseType() As Short
        Get
            BaseType = mvarBaseType
        End Get
        Set(ByVal Value As Short)
            mvarBaseType = Value
        End Set
    End Property
    Public Property receiveoperator() As Integer
        Get
            receiveoperator = mvarreceiveoperator
        End Get
        Set(ByVal Value As Integer)
            mvarreceiveoperator = Value
        End Set
    End Property
    Public Property receiveauthoriseoperator() As Integer
        Get
            receiveauthoriseoperator = mvarreceiveauthoriseoperator
        End Get
        Set(ByVal Value As Integer)
            mvarreceiveauthoriseoperator = Value
        End Set
    End Property
    Public Property remittanceentrynode() As Short
        Get
            remittanceentrynode = mvarremittanceentrynode
        End Get
        Set(ByVal Value As Short)
            mvarremittanceentrynode = Value
        End Set
    End Property
    Public Property remittanceauthorisenode() As Short
        Get
            remittanceauthorisenode = mvarremittanceauthorisenode
        End Get
        Set(ByVal Value As Short)
            mvarremittanceauthorisenode = Value
        End Set
    End Property
    Public Property CommissionPattern() As Integer
        Get
            CommissionPattern = mvarCommissionPattern
        End Get
        Set(ByVal Value As Integer)
            mvarCommissionPattern = Value
        End Set
    End Property
    Public Property PostagePattern() As Integer
        Get
            PostagePattern = mVarPostagePattern
        End Get
        Set(ByVal Value As Integer)
            mVarPostagePattern = Value
        End Set
    End Property
    Public Property IsMultipleEntry() As Short
        Get
            IsMultipleEntry = mVarIsMultipleEntry
        End Get
        Set(ByVal Value As Short)
            mVarIsMultipleEntry = Value
        End Set
    End Property
    Public Property FormCReceived() As Short
        Get
            FormCReceived = mVarFormCReceived
        End Get
        Set(ByVal Value As Short)
            mVarFormCReceived = Value
        End Set
    End Property
    Public Property AdviceNumber() As Integer
        Get
            AdviceNumber = mvarAdviceNumber
        End Get
        Set(ByVal Value As Integer)
            mvarAdviceNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' Messages are appended, each followed by "|", so several failures can be split apart by the
    ''' caller. IsValid and InsertUpdateRecord reset it; the helpers only append, including the bill
    ''' objects' own ErrorStr.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Value written to receiveauthorised when a batch is authorised.
    ''' </summary>
    Private Const vcYesFlag As Byte = 1

    ''' <summary>
    ''' Receive modes tested in IsValid: self draft, other bank and bankers cheque need a GL
    ''' account, other bank needs a sending branch name and the rest need a valid sending branch
    ''' code.
    ''' </summary>
    Private Const vcRecByAdvice As Byte = 0
    Private Const vcRecSelfDraf As Byte = 1
    Private Const vcRecOTHBank As Byte = 2
    Private Const vcRecBankersChq As Byte = 3

    ''' <summary>
    ''' Copies only the first row of rsMain into the properties, so for a multi-row batch the
    ''' per-bill fields describe the first bill. Returns quietly when rsMain is Nothing or has no
    ''' rows, leaving every property unchanged.
    ''' </summary>
    Private Sub FillProperties()
        ' Purpose   :   Fills up the class properties with the
        '               contents of the dataset.
        ' Inputs    :   None
        ' Outputs   :   None. Error is passed back to the calling
        '               function/sub. Throws a VSTLException.
        ' Written   :   14 January 2003

        Try
            If IsNothing(rsMain) Then
                Exit Sub
            Else
                If rsMain.Rows.Count = 0 Then
                    Exit Sub
                End If
            End If

            With rsMain.Rows(0)
                ' NULL numeric columns become 0 and NULL text columns become "", the reverse of
                ' the NULL-for-zero mapping in FillRs.
                BatchNo = IIf(IsDBNull(.Item("batchno")), 0, .Item("batchno"))
                ReceiveBy = IIf(IsDBNull(.Item("receiveby")), 0, .Item("receiveby"))
                ' Date columns keep DBNull.Value rather than a default date, so "no date" survives
                ' a load and save unchanged.
                ReceiveDate = IIf(IsDateNull(.Item("receivedate")), DBNull.Value, .Item("receivedate"))
                cType_Renamed = IIf(IsDBNull(.Item("ctype")), "", .Item("ctype"))
                BranchCode = IIf(IsDBNull(.Item("branchcode")), 0, .Item("branchcode"))
                BillType = IIf(IsDBNull(.Item("billtype")), 0, .Item("billtype"))
                billyear = IIf(IsDBNull(.Item("billyear")), 0, .Item("billyear"))
                ' The iccno column backs the Number property.
                Number = IIf(IsDBNull(.Item("iccno")), 0, .Item("iccno"))
                Amount = IIf(IsDBNull(.Item("amount")), 0, .Item("amount"))
                Commission = IIf(IsDBNull(.Item("commission")), 0, .Item("commission"))
                Postage = IIf(IsDBNull(.Item("postage")), 0, .Item("postage"))
                Exchange = IIf(IsDBNull(.Item("exchange")), 0, .Item("exchange"))
                Rebate = IIf(IsDBNull(.Item("rebate")), 0, .Item("rebate"))
                ODInterest = IIf(IsDBNull(.Item("odinterest")), 0, .Item("odinterest"))
                CreditAmount = IIf(IsDBNull(.Item("creditamount")), 0, .Item("creditamount"))
                returned = IIf(IsDBNull(.Item("returned")), 0, .Item("returned"))
                Favouring = IIf(IsDBNull(.Item("favouring")), "", .Item("favouring"))
                BankName = IIf(IsDBNull(.Item("bankname")), "", .Item("bankname"))
                sendbranchcode = IIf(IsDBNull(.Item("sendbranchcode")), 0, .Item("sendbranchcode"))
                sendbranchname = IIf(IsDBNull(.Item("sendbranchname")), "", .Item("sendbranchname"))
                schedulenumber = IIf(IsDBNull(.Item("schedulenumber")), 0, .Item("schedulenumber"))
                ScheduleType = IIf(IsDBNull(.Item("scheduletype")), "", .Item("scheduletype"))
                SubTrnCode = IIf(IsDBNull(.Item("subtrncode")), "", .Item("subtrncode"))
                AdviceDate = IIf(IsDBNull(.Item("advicedate")), DBNull.Value, .Item("advicedate"))
                ReceiveAmount = IIf(IsDBNull(.Item("receiveamount")), 0, .Item("receiveamount"))
                ClgBankCode = IIf(IsDBNull(.Item("clgbankcode")), 0, .Item("clgbankcode"))
                ClgBranchCode = IIf(IsDBNull(.Item("clgbranchcode")), 0, .Item("clgbranchcode"))
                ' Clearing type, cheque number and cheque date are read only for ReceiveBy 2; for
                ' other modes these properties keep whatever values they already held.
                If (ReceiveBy = 2) Then
                    ClearingType = IIf(IsDBNull(.Item("clearingtype")), "", .Item("clearingtype"))
                    ChequeNumber = IIf(IsDBNull(.Item("chequenumber")), 0, .Item("chequenumber"))
                    ChequeDate = IIf(IsDateNull(.Item("chequedate")), DBNull.Value, .Item("chequedate"))
                End If
                ' Clearing Type, Chequenumber, ChequeDate
                GLAccount = IIf(IsDBNull(.Item("glaccount")), 0, .Item("glaccount"))
                Particulars = IIf(IsDBNull(.Item("particulars")), "", .Item("particulars"))
                Operator_Renamed = IIf(IsDBNull(.Item("operator")), 0, .Item("operator"))
                Supervisor = IIf(IsDBNull(.Item("supervisor")), 0, .Item("supervisor"))
                realised = IIf(IsDBNull(.Item("realised")), 0, .Item("realised"))
                realisedate = IIf(IsDateNull(.Item("realisedate")), DBNull.Value, .Item("realisedate"))
                receiveauthorised = IIf(IsDBNull(.Item("receiveauthorised")), 0, .Item("receiveauthorised"))
                BaseType = IIf(IsDBNull(.Item("basetype")), 0, .Item("basetype"))
                receiveoperator = IIf(IsDBNull(.Item("receiveoperator")), 0, .Item("receiveoperator"))
                receiveauthoriseoperator = IIf(IsDBNull(.Item("receiveauthoriseoperator")), 0, .Item("receiveauthoriseoperator"))
                remittanceentrynode = IIf(IsDBNull(.Item("remittanceentrynode")), 0, .Item("remittanceentrynode"))
                remittanceauthorisenode = IIf(IsDBNull(.Item("remittanceauthorisenode")), 0, .Item("remittanceauthorisenode"))
                CommissionPattern = IIf(IsDBNull(.Item("CommissionPattern")), 0, .Item("CommissionPattern"))
                PostagePattern = IIf(IsDBNull(.Item("PostagePattern")), 0, .Item("PostagePattern"))
                FormCReceived = IIf(IsDBNull(.Item("FormCReceived")), 0, .Item("FormCReceived"))
                AdviceNumber = IIf(IsDBNull(.Item("AdviceNumber")), 0, .Item("AdviceNumber"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the properties into an existing row of rsMain, so the row must be added first. It
    ''' returns silently when rsMain is Nothing or empty, or when RowNumber is negative or not below
    ''' the row count (index 3 on a three-row table does nothing).
    ''' </summary>
    Private Sub FillRs(Optional ByVal RowNumber As Integer = 0)
        ' Purpose    Fills up the given row of the table with the
        '            class property values.
        ' Inputs     RowNumber: Index of the row to fill
        ' Outputs    None
        ' Written    09 January 2003.

        Try
            If Not (IsNothing(rsMain)) Then
                If rsMain.Rows.Count = 0 Then Exit Sub
                If RowNumber < 0 Then Exit Sub
                If RowNumber >= rsMain.Rows.Count Then Exit Sub
            Else
                Exit Sub
            End If
            With rsMain.Rows(RowNumber)
                ' Authorise leaves every data column as loaded from the database and only flags
                ' the row; all other operations rewrite the full row from the properties.
                If (OperationType = EnumClass.ICCRemittanceOperationType.enuICCRemAuthorise) Then
                    .Item("receiveauthorised") = vcYesFlag
                Else
                    ' Zero numbers and empty strings are stored as NULL so unset codes do not save
                    ' as real code 0.
                    .Item("batchno") = IIf(BatchNo = 0, DBNull.Value, BatchNo)
                    ' ReceiveBy, realised and receiveauthorised are stored as numbers even when 0,
                    ' never as NULL.
                    .Item("receiveby") = IIf(ReceiveBy = 0, 0, ReceiveBy)

                    .Item("receivedate") = IIf(IsDateNull(ReceiveDate), DBNull.Value, ReceiveDate)
                    .Item("ctype") = IIf(cType_Renamed = "", "ICC", cType_Renamed)
                    .Item("branchcode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                    .Item("billtype") = IIf(BillType = 0, DBNull.Value, BillType)
                    ' When billyear is 0 the year part of ReceiveDate is stored instead, and
                    ' InsertUpdateRecord has already set ReceiveDate to the branch working date
                    ' for Add and Revoke.
                    .Item("billyear") = IIf(billyear = 0, Year(ReceiveDate), billyear)
                    ' The iccno and amount columns take the values as they are, zeros included.
                    .Item("iccno") = Number
                    .Item("amount") = Amount
                    .Item("commission") = Commission
                    .Item("postage") = Postage
                    .Item("exchange") = Exchange
                    .Item("rebate") = Rebate
                    .Item("odinterest") = ODInterest
                    .Item("creditamount") = CreditAmount
                    .Item("returned") = returned
                    .Item("favouring") = Favouring
                    .Item("bankname") = BankName
                    .Item("sendbranchcode") = IIf(sendbranchcode = 0, DBNull.Value, sendbranchcode)
                    .Item("sendbranchname") = IIf(sendbranchname = "", DBNull.Value, sendbranchname)
                    .Item("schedulenumber") = IIf(schedulenumber = 0, DBNull.Value, schedulenumber)
                    .Item("scheduletype") = IIf(ScheduleType = "", DBNull.Value, ScheduleType)
                    .Item("subtrncode") = IIf(SubTrnCode = "", DBNull.Value, SubTrnCode)
                    .Item("advicedate") = IIf(IsDateNull(AdviceDate), DBNull.Value, AdviceDate)
                    .Item("glaccount") = IIf(GLAccount = 0, DBNull.Value, GLAccount)
                    .Item("receiveamount") = IIf(ReceiveAmount = 0, DBNull.Value, ReceiveAmount)
                    .Item("clgbankcode") = IIf(ClgBankCode = 0, DBNull.Value, ClgBankCode)
                    .Item("clgbranchcode") = IIf(ClgBranchCode = 0, DBNull.Value, ClgBranchCode)
                    .Item("clearingtype") = IIf(ClearingType = "", DBNull.Value, ClearingType)
                    .Item("chequenumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
                    .Item("chequedate") = IIf(IsDateNull(ChequeDate), DBNull.Value, ChequeDate)
                    .Item("particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                    .Item("realised") = IIf(realised = 0, 0, realised)
                    .Item("realisedate") = IIf(IsDateNull(realisedate), DBNull.Value, realisedate)
                    .Item("receiveauthorised") = IIf(receiveauthorised = 0, 0, receiveauthorised)
                    .Item("basetype") = IIf(BaseType = 0, DBNull.Value, BaseType)

                    .Item("CommissionPattern") = IIf(CommissionPattern = 0, DBNull.Value, CommissionPattern)
                    .Item("PostagePattern") = IIf(PostagePattern = 0, DBNull.Value, PostagePattern)
                    .Item("FormCReceived") = IIf(FormCReceived = 0, DBNull.Value, FormCReceived)
                    ' AdviceNumber is stored as it is, so 0 saves as 0 rather than NULL.
                    .Item("AdviceNumber") = AdviceNumber
                End If
                ' Add and Revoke stamp the entering operator and node; Authorise stamps the
                ' supervisor and authorising node and sets the authorised flag again.
                If (OperationType = EnumClass.ICCRemittanceOperationType.enuICCRemAdd) Or (OperationType = EnumClass.ICCRemittanceOperationType.enuRevoke) Then
                    .Item("operator") = IIf(Operator_Renamed = 0, 0, Operator_Renamed) 'vcDefault: operator's' code
                    .Item("remittanceentrynode") = IIf(remittanceentrynode = 0, DBNull.Value, remittanceentrynode)
                ElseIf (OperationType = EnumClass.ICCRemittanceOperationType.enuICCRemAuthorise) Then
                    .Item("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                    .Item("remittanceauthorisenode") = IIf(remittanceauthorisenode = 0, 0, remittanceauthorisenode)
                    .Item("receiveauthorised") = vcYesFlag
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Builds fresh helper objects and empty detail collections, replacing those created by the
    ''' field initialisers; called from the constructor.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' Purpose    Class initialize event
        ' Inputs     None
        ' Outputs    None
        ' Modified    08 January 2003

        Try
            mBranchMaster = New bBranchMaster
            mClearingBank = New bClearingBanks
            mClaeringBranch = New bClearingBranches
            mBillsCtrl = New bBillsControl
            vColRemtBatch = New bICCRemDtlCol
            vColOrgBatch = New bICCRemDtlCol
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Class_Initialize_Renamed", g_modName)
        End Try
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Loads the stored rows for a branch and batch into rsMain and fills the properties from the
    ''' first row. With pGetColData it also loads both detail collections, and the result then
    ''' follows vColRemtBatch.GetRecords, so a missing detail list returns False even when the
    ''' header row was found.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, Optional ByVal pGetColData As Boolean = True) As Boolean
        ' Purpose   : Returns the data for a remittance batch.
        ' Inputs    :
        '             pBranchCode  Branch Code
        '             pBatchNo     Batch Number
        '             pGetColData  Also loads the batch details
        ' Outputs   :
        '             True if the record is found.
        ' Written   :   13 November 2002
        ' Modified  :   08-Jan-2003


        Try

            Dim dsICCRemittance As New Solroza.Banking.CBS.CBSData.dICCRemittance

            dsICCRemittance = New Solroza.Banking.CBS.CBSData.dICCRemittance

            ' The third argument is passed as Nothing; the returned table replaces rsMain
            ' entirely.
            rsMain = dsICCRemittance.GetRecord(pBranchCode, pBatchNo, Nothing)

            If (rsMain.Rows.Count <> 0) Then
                FillProperties()
                GetRecord = True
            End If

            If pGetColData = True Then
                ' The detail lookups use the BranchCode and BatchNo properties set by
                ' FillProperties, not the parameters; when no row was found they keep their
                ' earlier values.
                If vColRemtBatch.GetRecords(BranchCode, BatchNo) Then
                    GetRecord = True
                    ' Loaded from the same keys as vColRemtBatch, so vColOrgBatch starts as a copy
                    ' of the stored details that revoke can walk later.
                    If vColOrgBatch.GetRecords(BranchCode, BatchNo) Then
                    End If
                Else
                    GetRecord = False
                    Exit Function
                End If
            End If
            dsICCRemittance = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the batch according to OperationType. Revoke deletes the loaded rows and unmarks the
    ''' original bills. Add writes one row per bill and marks each bill. Authorise flags the stored
    ''' rows, posts account entries and records remittance details on each bill. Each later step
    ''' runs only if the earlier one returned True, and the first False is returned with reasons in
    ''' ErrorStr.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        ' Purpose  : Inserts/ Updates the record based on the flag passed.
        ' Inputs   :    UpdateMode - Determines the kind of updation
        ' Outputs  : True if successful
        '            False if failure
        '
        ' Written   : 11 January 2003

        Try
            Dim objdICCRemittance As Solroza.Banking.CBS.CBSData.dICCRemittance

            ' Receives the branch working date, which becomes ReceiveDate for Add and Revoke and
            ' is passed to the bill-marking helpers.
            Dim mvarWorkingDate As Object = ""
            ' Local variable that hides the field of the same name but refers to the same object.
            Dim mBranchMaster As bBranchMaster
            Dim Jcount As Integer
            Dim i As Short
            Dim TotalAmount As Double
            Dim ItemCount As Short
            Dim DRowIndex As Integer

            ErrorStr = ""
            mBranchMaster = Me.mBranchMaster
            ' An unknown branch stops the save before anything is read or written.
            If mBranchMaster.GetRecord(BranchCode) = False Then
                ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0274") & "|"
                InsertUpdateRecord = False
                Exit Function
            Else
                mvarWorkingDate = mBranchMaster.WorkingDate
                If OperationType = EnumClass.ICCRemittanceOperationType.enuICCRemAdd Or OperationType = EnumClass.ICCRemittanceOperationType.enuRevoke Then
                    ReceiveDate = mvarWorkingDate
                End If
            End If

            mBranchMaster = Nothing

            TotalAmount = 0

            ' The collection is 1-based. For example, items with credit amounts 100, 250 and 50
            ' give a ReceiveAmount of 400.
            For i = 1 To vColRemtBatch.Count
                Dim vItem As iICCRemDtl
                vItem = vColRemtBatch.Item(i)
                TotalAmount += vItem.CreditAmount
            Next

            ReceiveAmount = TotalAmount
            objdICCRemittance = New Solroza.Banking.CBS.CBSData.dICCRemittance

            If rsMain Is Nothing Then rsMain = New DataTable

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Branch 0 and batch 0 are used only to get the column layout of the table; rows
                ' are added below.
                rsMain = objdICCRemittance.GetRecord(0, 0, Nothing)                '   The RecordSet is not filled
                ' with values - rsMain
                '   Just to obtain the Structure of the Recordset.
                If Not (IsMultipleEntry = 1) Then
                    ' Reserves the next batch number for the branch; with IsMultipleEntry = 1 the
                    ' caller's BatchNo is kept so several entries share one batch.
                    BatchNo = objdICCRemittance.SetNextBatchNumber(BranchCode)

                End If
            End If

            If OperationType = EnumClass.ICCRemittanceOperationType.enuICCRemAdd Or OperationType = EnumClass.ICCRemittanceOperationType.enuRevoke Then

                ' Every row of rsMain is deleted and saved. rsMain therefore has to hold the rows
                ' loaded by GetRecord, with UpdateMode not Insert, because an Insert has just
                ' replaced it with an empty table.
                If OperationType = EnumClass.ICCRemittanceOperationType.enuRevoke Then
                    For Each DRow As DataRow In rsMain.Rows
                        DRow.Delete()
                    Next
                    ' The stored bills are then unmarked from vColOrgBatch; the function returns
                    ' here without reaching the Add steps.
                    InsertUpdateRecord = objdICCRemittance.InsertUpdateRecord(rsMain)
                    If OperationType = EnumClass.ICCRemittanceOperationType.enuRevoke Then
                        If InsertUpdateRecord = True Then
                            InsertUpdateRecord = fMarkICCIBCRecRevoke(BranchCode, BatchNo, mvarWorkingDate)
                        End If
                    End If
                    Exit Function
                End If

                ' Single-bill mode: the receive and credit amounts both equal Amount, and the
                ' detail collection is rebuilt with just this bill so fMarkICCRecAuthorised marks
                ' only it.
                If ReceiveBy = 2 Then
                    ReceiveAmount = Amount
                    CreditAmount = Amount

                    ' BaseType comes from the bill type's control record; if that lookup fails the
                    ' earlier BaseType is kept.
                    If (mBillsCtrl.GetRecord(BillType) = True) Then BaseType = mBillsCtrl.BaseType

                    vColRemtBatch.RemoveContents()
                    vColRemtBatch.Add(BatchNo, cType_Renamed, BaseType, BranchCode, BillType, Number, billyear, Amount, Commission, Postage, Exchange, Rebate, ODInterest, CreditAmount, 0, 0, 0)
                    rsMain.Rows.Add(rsMain.NewRow)
                    ' The table built for Insert has no rows before this, so the row just added is
                    ' row 0.
                    FillRs(0)
                    ItemCount += 1
                Else
                    ' Multi-bill mode: item k of the 1-based collection fills 0-based row k - 1;
                    ' for example, item 1 goes to row 0. The per-bill properties are overwritten
                    ' from each item before FillRs, so each row gets the shared header values plus
                    ' that item's bill values.
                    ItemCount = 1
                    Jcount = vColRemtBatch.Count
                    DRowIndex = 0

                    While (ItemCount < (Jcount + 1))
                        rsMain.Rows.Add(rsMain.NewRow)
                        With vColRemtBatch.Item(ItemCount)
                            billyear = .billyear
                            BaseType = .BaseType
                            BillType = .billtype
                            Commission = .Commission
                            CommissionPattern = .CommissionPattern
                            CreditAmount = .CreditAmount
                            Exchange = .Exchange
                            Number = .number
                            Amount = .Amount
                            ODInterest = .ODInterest
                            Postage = .Postage
                            Rebate = .Rebate
                            FormCReceived = .FormCReceived
                        End With
                        FillRs(DRowIndex)
                        DRowIndex = DRowIndex + 1
                        ItemCount += 1
                    End While

                End If

                ' The bills are marked with pMarkRecOnly left as True, only after the rows have
                ' been saved.
                InsertUpdateRecord = objdICCRemittance.InsertUpdateRecord(rsMain)

                If OperationType = EnumClass.ICCRemittanceOperationType.enuRevoke Then
                    If InsertUpdateRecord = True Then
                        InsertUpdateRecord = fMarkICCIBCRecRevoke(BranchCode, BatchNo, mvarWorkingDate)
                    End If
                End If

                If InsertUpdateRecord = True Then
                    InsertUpdateRecord = fMarkICCRecAuthorised(BranchCode, BatchNo, mvarWorkingDate)
                End If

            ElseIf OperationType = EnumClass.ICCRemittanceOperationType.enuICCRemAuthorise Then
                ' Authorise reloads the stored rows so FillRs only sets the supervisor, node and
                ' flag columns on each one.
                rsMain = objdICCRemittance.GetRecord(BranchCode, BatchNo, Nothing)
                For DRowIndex = 0 To (rsMain.Rows.Count - 1)
                    FillRs(DRowIndex)
                Next
                InsertUpdateRecord = objdICCRemittance.InsertUpdateRecord(rsMain)
                If InsertUpdateRecord = True Then
                    ' Account entries are posted only after the rows are saved, and the bill
                    ' records get their remittance details (pMarkRecOnly False) only after posting
                    ' succeeds.
                    InsertUpdateRecord = fPostAcEntriesOnAutho(mvarWorkingDate, IsMultipleEntry) '    Posting A/C Entries
                    If InsertUpdateRecord = True Then
                        InsertUpdateRecord = fMarkICCRecAuthorised(BranchCode, BatchNo, mvarWorkingDate, False)
                    End If
                End If
            End If

            objdICCRemittance = Nothing
            objdICCRemittance = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' For each item in vColRemtBatch, chooses the bicc or bibc object by BaseType, loads the bill
    ''' and updates it. With pMarkRecOnly True it checks AllowRemittance and saves under the
    ''' authorise operation; with False it checks AllowRemittanceAuthorise and copies the remittance
    ''' details before saving. It returns True only if no check or save failed.
    ''' </summary>
    Private Function fMarkICCRecAuthorised(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, ByVal pWorkingDate As Object, Optional ByVal pMarkRecOnly As Boolean = True) As Boolean
        Dim TempObj As Object
        Dim mTmpICCObj As bicc
        Dim mTmpIBCObj As bibc
        Dim ItemCount As Integer
        Dim RecType As Byte

        Try

            mTmpICCObj = New bicc
            mTmpIBCObj = New bibc

            mTmpICCObj = New bicc
            mTmpIBCObj = New bibc
            fMarkICCRecAuthorised = True
            ' The branch, batch and empty-collection checks record a message and set False, but
            ' the loop below still runs; with an empty collection it runs zero times.
            If pBranchCode = 0 Then
                fMarkICCRecAuthorised = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0913") & "|"
            End If
            If pBatchNo = 0 Then
                fMarkICCRecAuthorised = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0914") & "|"
            End If

            If vColRemtBatch.Count = 0 Then
                fMarkICCRecAuthorised = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0915") & "|"
            End If

            For ItemCount = 1 To vColRemtBatch.Count
                Dim tmpItem As iICCRemDtl
                tmpItem = vColRemtBatch.Item(ItemCount)
                ' RecType 1 selects the bicc object and 2 the bibc object; every later test is
                ' RecType = 1 versus anything else.
                Select Case tmpItem.BaseType
                    Case EnumClass.iBase.enuICC
                        TempObj = mTmpICCObj
                        RecType = 1
                    Case EnumClass.iBase.enuIBC
                        TempObj = mTmpIBCObj
                        RecType = 2
                End Select
                ' The operation type is set on the bill object before it is loaded: authorise for
                ' mark-only calls, remittance-pending for full updates.
                If pMarkRecOnly = True Then
                    If RecType = 1 Then
                        mTmpICCObj.OperationType = EnumClass.EnICCOperationType.enuAuthorise
                    Else
                        mTmpIBCObj.OperationType = EnumClass.EnIBcOperationType.enuAuthorise
                    End If
                Else
                    If RecType = 1 Then
                        mTmpICCObj.OperationType = EnumClass.EnICCOperationType.enuIccRemmittancePending
                    Else
                        mTmpIBCObj.OperationType = EnumClass.EnIBcOperationType.enuIBCRemittancePending
                    End If
                End If
                If RecType = 1 Then
                    TempObj = mTmpICCObj
                    ' A bill that cannot be loaded adds its object's ErrorStr and ends the loop,
                    ' so the remaining items are not processed.
                    If mTmpICCObj.GetRecord(pBranchCode, vColRemtBatch.Item(ItemCount).billtype, vColRemtBatch.Item(ItemCount).number, vColRemtBatch.Item(ItemCount).billyear, Nothing) = True Then
                    Else
                        ErrorStr = ErrorStr & mTmpICCObj.ErrorStr
                        fMarkICCRecAuthorised = False
                        Exit For
                    End If
                Else
                    TempObj = mTmpIBCObj
                    If mTmpIBCObj.GetRecord(pBranchCode, vColRemtBatch.Item(ItemCount).billtype, vColRemtBatch.Item(ItemCount).number, vColRemtBatch.Item(ItemCount).billyear, Nothing) = True Then
                    Else
                        ErrorStr = ErrorStr & mTmpIBCObj.ErrorStr
                        fMarkICCRecAuthorised = False
                        Exit For
                    End If
                End If
                ' A failed permission check only records the error and sets False; processing of
                ' the same item continues.
                If pMarkRecOnly = True Then
                    If TempObj.AllowRemittance = False Then
                        fMarkICCRecAuthorised = False
                        ErrorStr = ErrorStr & TempObj.ErrorStr
                    End If
                Else
                    If TempObj.AllowRemittanceAuthorise = False Then
                        fMarkICCRecAuthorised = False
                        ErrorStr = ErrorStr & TempObj.ErrorStr
                    End If
                End If
                If pMarkRecOnly = True Then
                    If RecType = 1 Then
                        If (mTmpICCObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = False) Then
                            fMarkICCRecAuthorised = False
                            ErrorStr = ErrorStr & mTmpICCObj.ErrorStr
                        Else
                            ' A successful mark-only save moves straight to the next item.
                            Continue For
                        End If
                    Else
                        If (mTmpIBCObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, 0, 0) = False) Then
                            fMarkICCRecAuthorised = False
                            ErrorStr = ErrorStr & mTmpIBCObj.ErrorStr
                        Else
                            Continue For
                        End If
                    End If
                Else
                    ' For a full update the bill gets the working date as realise date, the
                    ' clearing bank and sending branch, Favouring, and the item's commission,
                    ' postage, exchange (as adjustment) and credit amount. It also gets the
                    ' operator, supervisor and GL account, all set late-bound through TempObj.
                    If RecType = 1 Then
                        TempObj.realisedate = pWorkingDate
                        ' The clearing bank code is stored as a string on the bicc record.
                        TempObj.remmittancebank = CStr(ClgBankCode)
                        TempObj.remmittancebranch = sendbranchcode
                        TempObj.Favouring = Favouring
                        TempObj.RemtCommission = vColRemtBatch.Item(ItemCount).Commission
                        TempObj.RemtPostage = vColRemtBatch.Item(ItemCount).Postage
                        TempObj.RemtAdjustment = vColRemtBatch.Item(ItemCount).Exchange

                        TempObj.remtamount = vColRemtBatch.Item(ItemCount).CreditAmount
                        TempObj.remtoperator = Operator_Renamed
                        TempObj.remtsupervisor = Supervisor
                        TempObj.remtglno = GLAccount

                        If TempObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = False Then
                            ErrorStr = ErrorStr & TempObj.ErrorStr
                            fMarkICCRecAuthorised = False
                        End If
                    Else
                        ' IBC bills get the same details under their own field names; only the
                        ' supervisor is recorded, converted to a string, and no remittance bank is
                        ' set.
                        mTmpIBCObj.realisedate = pWorkingDate
                        mTmpIBCObj.remmittancebranch = sendbranchcode
                        mTmpIBCObj.Favouring = Favouring
                        mTmpIBCObj.reccommission = vColRemtBatch.Item(ItemCount).Commission
                        mTmpIBCObj.recpostage = vColRemtBatch.Item(ItemCount).Postage
                        mTmpIBCObj.recadjustment = vColRemtBatch.Item(ItemCount).Exchange

                        mTmpIBCObj.recamount = vColRemtBatch.Item(ItemCount).CreditAmount
                        mTmpIBCObj.recsupervisor = CStr(Supervisor)
                        mTmpIBCObj.remtglno = GLAccount
                        If mTmpIBCObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, 0, 0) = False Then
                            ErrorStr = ErrorStr & mTmpIBCObj.ErrorStr
                            fMarkICCRecAuthorised = False
                        End If
                    End If

                End If
            Next
            mTmpICCObj = Nothing
            mTmpIBCObj = Nothing
            TempObj = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkICCRecAuthorised", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Walks vColOrgBatch, the details as stored, loading each bill under the remittance-pending
    ''' operation. Bills for which AllowRemittanceAuthorise is True are switched to the unmark
    ''' operation and saved. Bills that fail to load or are not allowed are skipped without changing
    ''' the result; only the precondition checks or a failed save return False.
    ''' </summary>
    Private Function fMarkICCIBCRecRevoke(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, ByVal pWorkingDate As Object) As Boolean
        Dim TempObj As Object
        Dim mTmpICCObj As bicc
        Dim mTmpIBCObj As bibc
        Dim ItemCount As Integer
        Dim RecType As Byte

        Try

            mTmpICCObj = New bicc
            mTmpIBCObj = New bibc
            TempObj = ""
            mTmpICCObj = New bicc
            mTmpIBCObj = New bibc
            fMarkICCIBCRecRevoke = True
            If pBranchCode = 0 Then
                fMarkICCIBCRecRevoke = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0916") & "|"
            End If
            If pBatchNo = 0 Then
                fMarkICCIBCRecRevoke = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0917") & "|"
            End If

            If vColOrgBatch.Count = 0 Then
                fMarkICCIBCRecRevoke = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0918") & "|"
            End If

            For ItemCount = 1 To vColOrgBatch.Count
                Dim tmpItem As iICCRemDtl
                tmpItem = vColOrgBatch.Item(ItemCount)
                Select Case tmpItem.BaseType
                    Case EnumClass.iBase.enuICC
                        TempObj = mTmpICCObj
                        RecType = 1
                    Case EnumClass.iBase.enuIBC
                        TempObj = mTmpIBCObj
                        RecType = 2
                End Select
                If RecType = 1 Then
                    mTmpICCObj.OperationType = EnumClass.EnICCOperationType.enuIccRemmittancePending
                Else
                    mTmpIBCObj.OperationType = EnumClass.EnIBcOperationType.enuIBCRemittancePending
                End If
                ' GetRecord is called late-bound through TempObj, so the same call serves both
                ' bicc and bibc objects.
                If TempObj.GetRecord(pBranchCode, vColOrgBatch.Item(ItemCount).billtype, vColOrgBatch.Item(ItemCount).number, vColOrgBatch.Item(ItemCount).billyear) = True Then
                    If TempObj.AllowRemittanceAuthorise = True Then
                        If RecType = 1 Then
                            ' enuICCUnMarkRemitt for ICC bills and enuUnRemit for IBC bills are
                            ' the operations that clear the remittance mark on save.
                            TempObj.OperationType = EnumClass.EnICCOperationType.enuICCUnMarkRemitt
                        Else
                            TempObj.OperationType = EnumClass.EnIBcOperationType.enuUnRemit
                        End If
                        If TempObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = True Then
                            Continue For
                        Else
                            fMarkICCIBCRecRevoke = False
                        End If
                    End If
                End If
            Next
            mTmpICCObj = Nothing
            mTmpIBCObj = Nothing
            TempObj = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkICCIBCRecRevoke", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' For Add and Revoke, fills a default GL account and checks every bill can be remitted. It
    ''' also checks the GL account and sending branch required by ReceiveBy, and the branch itself.
    ''' Authorise checks only the branch, and any other operation returns True. Every check runs
    ''' even after one fails, so ErrorStr can hold several messages.
    ''' </summary>
    Public Function IsValid() As Boolean
        ' Purpose    :   Checks whether the data items filled are valid.
        '
        ' Inputs     :   None
        ' Outputs    :
        '                True  - If data is valid.
        '                False - If one or more data items are invalid.
        ' Written    :   07 January 2003

        Try

            Dim Jcount As Object
            Dim ItemCount As Integer
            Dim TotalAmount As Double

            IsValid = True

            ErrorStr = ""

            If OperationType = EnumClass.ICCRemittanceOperationType.enuICCRemAdd Or OperationType = EnumClass.ICCRemittanceOperationType.enuRevoke Then
                ' Runs first so that a 0 GLAccount gets the head office account before the GL
                ' checks below; if none is found the Msg0920 error follows.
                Call sSetGLACNO()

                Jcount = vColRemtBatch.Count
                ItemCount = 1
                TotalAmount = 0

                ' Single-bill mode checks the bill described by the properties. Otherwise each
                ' detail item is checked, with Msg0919 formatted using ItemCount + 1, so item 1
                ' passes 2.
                If ReceiveBy = 2 Then
                    If (mBillsCtrl.GetRecord(BillType) = True) Then BaseType = mBillsCtrl.BaseType
                    Dim BillAmount As Double = 0
                    If fIsBillValidForRemittance(BranchCode, BillType, Number, billyear, BillAmount) = False Then
                        IsValid = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0919"), ItemCount + 1) & "|"
                    End If
                Else
                    Dim tmpICCRemDtl As iICCRemDtl
                    While (ItemCount < (Jcount + 1))
                        tmpICCRemDtl = vColRemtBatch.Item(ItemCount)
                        Dim BillAmount As Double = 0
                        If fIsBillValidForRemittance(BranchCode, tmpICCRemDtl.billtype, tmpICCRemDtl.number, tmpICCRemDtl.billyear, BillAmount) = False Then
                            IsValid = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0919"), ItemCount + 1) & "|"
                        End If
                        ItemCount = ItemCount + 1
                    End While
                End If
                ' ReceiveBy 1, 2 and 3 need a non-zero GL account that fValidAccounts finds for
                ' the branch; by-advice (0) needs no GL account.
                Select Case ReceiveBy
                    Case vcRecSelfDraf, vcRecOTHBank, vcRecBankersChq
                        If (GLAccount = 0) Then
                            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0920") & "|"
                            IsValid = False
                        ElseIf (fValidAccounts(GLAccount, BranchCode) = False) Then
                            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0921") & "|"
                            IsValid = False
                        End If
                End Select
                ' The other-bank mode needs a sending branch name. The other three modes need a
                ' valid sending branch code, except when getBankNature() returns 17 and BillType
                ' is 54 or 55, where that check is skipped.
                Select Case ReceiveBy
                    Case vcRecOTHBank
                        If (sendbranchname = "") Then
                            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0922") & "|"
                            IsValid = False
                        End If
                    Case vcRecBankersChq, vcRecByAdvice, vcRecSelfDraf
                        If ((getBankNature() = 17) AndAlso ((BillType = 54) OrElse (BillType = 55))) = False Then
                            If (fIsValidBranch(sendbranchcode) = False) Then
                                ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0923") & "|"
                                IsValid = False
                            End If
                        End If
                End Select
                ' An invalid branch sets False without adding a message to ErrorStr.
                If (fIsValidBranch(BranchCode) = False) Then
                    IsValid = False
                End If
            ElseIf OperationType = EnumClass.ICCRemittanceOperationType.enuICCRemAuthorise Then
                If (fIsValidBranch(BranchCode) = False) Then
                    IsValid = False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns True without performing any check.
    ''' </summary>
    Private Function fIsValidEntry() As Boolean
        ' Purpose   :   Carries out the checks at the data entry
        '               level.
        ' Inputs    :   None
        ' Outputs   :
        '               True  - If data entry checks are passed.
        '               False - Failure of one or more checks.
        ' Written   :   06 January 2003

        Try
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsValidEntry", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Returns whether bBranchMaster.GetRecord finds the branch. A new instance is used on each
    ''' call, so the shared mBranchMaster field keeps its loaded record.
    ''' </summary>
    Private Function fIsValidBranch(ByRef pBranchCode As Integer) As Boolean
        ' Purpose   :   Verifies whether the branch is valid
        '
        ' Inputs    :   pBranchCode - The branch code
        ' Outputs   :
        '               TRUE - Valid branch
        '               FALSE - Invalid branch
        '
        ' Written   :   09 January 2003
        Try
            Dim mBranch As New bBranchMaster
            mBranch = New bBranchMaster
            fIsValidBranch = mBranch.GetRecord(pBranchCode)
            mBranch = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsValidBranch", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Returns the result of bAccounts.GetRecord for the account number with the remaining
    ''' arguments fixed; the branch code parameter is not passed on.
    ''' </summary>
    Private Function fValidAccounts(ByRef pAcNo As Double, ByRef pBranchCode As Integer) As Boolean
        ' Purpose   :   This function Check whether the account is valid or not
        '
        '               The Function Checks Whether the Account Number which
        '               is Passed is exist or not
        ' Inputs    :   Ac No and Branch Code
        ' Output    :   True if the account exists
        Dim Accounts As bAccounts
        Dim vcSundryRsType As Object

        Try
            Accounts = New bAccounts
            Accounts = New bAccounts
            fValidAccounts = Accounts.GetRecord(pAcNo, vcSundryRsType, 0, 0.0F, True, True)
            Accounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidAccounts", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Uses the bill type's control record to choose a bicc or bibc object, loads the bill under
    ''' the authorise operation and returns its AllowRemittance. On success pBillAmount receives
    ''' CreditAmount for ICC bills or billamount for IBC bills. An unknown bill type returns False
    ''' with no message, and a failed load or refusal appends the bill object's ErrorStr.
    ''' </summary>
    Public Function fIsBillValidForRemittance(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal pICCNumber As Integer, ByVal pyear As Integer, Optional ByRef pBillAmount As Double = 0) As Boolean
        Dim TempObj As Object
        ' Local lookup object, separate from the mBillsCtrl field, so validating a bill does not
        ' change the field's loaded record.
        Dim mBillsCtrl As bBillsControl
        Dim RecType As Byte
        Dim mTmpICCObj As bicc
        Dim mTmpIBCObj As bibc

        Try
            mBillsCtrl = New bBillsControl
            TempObj = ""
            mTmpICCObj = New bicc
            mTmpIBCObj = New bibc
            mBillsCtrl = New bBillsControl
            With mBillsCtrl
                If (.GetRecord(pBillCtrlCode) = True) Then
                    Select Case .BaseType
                        Case EnumClass.iBase.enuICC
                            mTmpICCObj = New bicc
                            TempObj = mTmpICCObj
                            TempObj.OperationType = EnumClass.EnICCOperationType.enuAuthorise
                            RecType = 1
                        Case EnumClass.iBase.enuIBC
                            mTmpIBCObj = New bibc
                            TempObj = mTmpIBCObj
                            TempObj.OperationType = EnumClass.EnIBcOperationType.enuAuthorise
                            RecType = 2
                    End Select
                Else
                    Return False
                End If
            End With
            If (TempObj.GetRecord(pBranchCode, pBillCtrlCode, pICCNumber, pyear) = True) Then
                fIsBillValidForRemittance = TempObj.AllowRemittance
                If TempObj.AllowRemittance = False Then
                    ErrorStr = ErrorStr & TempObj.ErrorStr
                    fIsBillValidForRemittance = False
                    Exit Function
                Else
                    If RecType = 1 Then
                        pBillAmount = TempObj.CreditAmount
                    ElseIf RecType = 2 Then
                        pBillAmount = TempObj.billamount
                    End If
                End If
            Else
                ErrorStr = ErrorStr & TempObj.ErrorStr
                fIsBillValidForRemittance = False
                Exit Function
            End If
            TempObj = Nothing
            mTmpICCObj = Nothing
            mTmpIBCObj = Nothing
            ' Reached only after the bill loaded and AllowRemittance was True.
            fIsBillValidForRemittance = True


        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsBillValidForRemittance", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Only a 0 GLAccount is changed, to the head office account from the bank parameters; a
    ''' non-zero account is kept, and if the parameters are not found it stays 0.
    ''' </summary>
    Private Sub sSetGLACNO()
        'Purpose    :   Sets the GL Account Number
        '            either to the Head Office Account or
        '            to the Receiving Branch GL Account Number
        'Inputs      -   None
        ' Output     None
        '
        Try
            Dim mBankparameters As New bBankParameters
            mBankparameters = New bBankParameters
            If (GLAccount = 0) Then

                mBankparameters = New bBankParameters
                If (mBankparameters.GetRecord = True) Then
                    GLAccount = mBankparameters.HOGLAc
                End If
            End If
            mBankparameters = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sSetGLACNO", g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the table from the data-layer dBillsControl.fGetBillTypeForRemittance unchanged.
    ''' </summary>
    Public Function fGetBillTypeForRemittance() As DataTable
        Try
            Dim objdBillsControl As New Solroza.Banking.CBS.CBSData.dBillsControl

            objdBillsControl = New Solroza.Banking.CBS.CBSData.dBillsControl

            fGetBillTypeForRemittance = objdBillsControl.fGetBillTypeForRemittance

            objdBillsControl = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBillTypeForRemittance", g_modName)
        End Try
    End Function


End Class
