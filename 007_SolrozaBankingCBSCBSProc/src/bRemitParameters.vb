' Loads, checks and saves the parameters for one remittance type and ledger account, kept as a
' head-office row in rsMain plus a branch-level object in RemitBrParam. GetRecord reads the
' head-office row and copies it into the properties through FillProperties. For a real branch it
' also loads RemitBrParam, and it then runs IsValid to resolve the account names. IsValid,
' IsValidAccount, CheckAccount, IsValidFinal and IsValidInstrAlpha_No add their messages to the
' shared ErrorStr and share the objAccounts instance that IsValid creates. InsertUpdateRecord
' writes the properties back through FillRs and saves either rsMain or RemitBrParam, depending on
' RemitBrParam.BranchCode. Inserts and deletes also write change-history entries, and for a delete
' RecordChanges compares the stored row with the properties field by field.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class bRemitParameters : Inherits BusinessCommon
    ''' <summary>
    ''' Keeps the settings of one remittance type and ledger account. The head-office row sits in
    ''' rsMain, and the branch-level settings sit in RemitBrParam. gModuleName is passed to
    ''' LANVOVEXError so that rethrown errors name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRemitParameters"
    ''' <summary>
    ''' Collects validation messages across calls. IsValid and IsValidFinal clear it first, and
    ''' every check appends to it. Most messages from the IsValid side end in vbNewLine, while
    ''' IsValidFinal and IsValidInstrAlpha_No end theirs with "|", so a caller splitting the text
    ''' has to know which check filled it.
    ''' </summary>
    Public ErrorStr As String
    Private mvarCode As Integer
    Private mvarDescription As String
    Private mvarType As Short
    ''' <summary>
    ''' Ledger account number kept as a Double. Together with mvarType it is the key passed to every
    ''' dRemitParameters lookup and stored on every change-history entry.
    ''' </summary>
    Private mvarAccountCode As Double
    Private mvarCommissionPLAC As Double
    Private mvarExchangePLAC As Double
    Private mvarSubTrCode As String
    Private mvarCancelAccountNo As Double
    Private mvarCancelCharges As Decimal
    Private mvarCancelChargesPLAc As Double
    Private mvarGenerateCancelEntry As Short
    Private mvarPANforCashAmount As Decimal
    Private mvarProtectionNoApplicable As Short
    Private mvarBranchwiselimitCheck As Short
    Private mvarHYBaltransferToHO As Short
    Private mvarBCLapsePeriod As Integer
    Private mvarBCLapseGLAccountNo As Double
    Private mvarCreditSchNo As String
    Private mvarDebitSchNo As String
    ''' <summary>
    ''' The account-name fields are set only by IsValid and IsValidAccount, from objAccounts.Name
    ''' right after a successful CheckAccount. They are never read from or written to rsMain.
    ''' </summary>
    Private mvarGLAcName As String
    Private mvarCommPLAcName As String
    Private mvarExchPLAcName As String
    Private mvarCancAcName As String
    Private mvarCancChgAcName As String
    Private mvarLapseAcName As String
    ''' <summary>
    ''' The instrument alpha and number of the branch row as GetRecord last loaded it. IsValidFinal
    ''' compares RemitBrParam's current values with this pair, and RecordChanges logs the pair.
    ''' </summary>
    Private OldInstruAlpha As String
    Private OldInstruNo As Integer
    Private mvarDDBCPrintReq As Short
    Private mvarTRFLimitForPAN As Decimal
    Private mvarblnIsPaySlip As Boolean
    ''' <summary>
    ''' IsPayslip, ProtectionNoAtPrint and CheckTrndateForPay are stored as they are by FillRs.
    ''' Unlike the Short flags above, a 0 or False is saved as a value rather than as NULL.
    ''' </summary>
    Private mvarProtectionNoAtPrint As Byte
    Private mvarCheckTrndateForPay As Byte

    ''' <summary>
    ''' The name properties are read-only and filled during validation. After a successful GetRecord
    ''' they hold values, because GetRecord calls IsValid once the row is loaded.
    ''' </summary>
    Public ReadOnly Property LapseAcName() As String
        Get
            LapseAcName = mvarLapseAcName
        End Get
    End Property
    Public ReadOnly Property CancelChgAcName() As String
        Get
            CancelChgAcName = mvarCancChgAcName
        End Get
    End Property
    Public ReadOnly Property CancelAcName() As String
        Get
            CancelAcName = mvarCancAcName
        End Get
    End Property
    Public ReadOnly Property ExchangePLAcName() As String
        Get
            ExchangePLAcName = mvarExchPLAcName
        End Get
    End Property
    Public ReadOnly Property CommissionPLAcName() As String
        Get
            CommissionPLAcName = mvarCommPLAcName
        End Get
    End Property
    Public ReadOnly Property GLAccountName() As String
        Get
            GLAccountName = mvarGLAcName
        End Get
    End Property
    ''' <summary>
    ''' Neither FillProperties nor FillRs touches Code, so a value set here never reaches rsMain
    ''' through this class.
    ''' </summary>
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' RemitType is a Short code. IsValidFinal and IsValidAccount compare it with RemittanceParam
    ''' members, and IsValid compares it with the numbers 1, 2, 3 and 5. FillRs stores 0 as NULL.
    ''' </summary>
    Public Property RemitType() As Short
        Get
            RemitType = mvarType
        End Get
        Set(ByVal Value As Short)
            mvarType = Value
        End Set
    End Property
    ''' <summary>
    ''' Together with RemitType this picks the head-office row. InsertUpdateRecord passes both to
    ''' GetRecord and copies them onto RemitBrParam, and IsValid rejects 0.
    ''' </summary>
    Public Property AccountCode() As Double
        Get
            AccountCode = mvarAccountCode
        End Get
        Set(ByVal Value As Double)
            mvarAccountCode = Value
        End Set
    End Property
    Public Property CommissionPLAC() As Double
        Get
            CommissionPLAC = mvarCommissionPLAC
        End Get
        Set(ByVal Value As Double)
            mvarCommissionPLAC = Value
        End Set
    End Property
    Public Property ExchangePLAC() As Double
        Get
            ExchangePLAC = mvarExchangePLAC
        End Get
        Set(ByVal Value As Double)
            mvarExchangePLAC = Value
        End Set
    End Property
    Public Property SUBTRCODE() As String
        Get
            SUBTRCODE = mvarSubTrCode
        End Get
        Set(ByVal Value As String)
            mvarSubTrCode = Value
        End Set
    End Property
    Public Property CancelAccountNo() As Double
        Get
            CancelAccountNo = mvarCancelAccountNo
        End Get
        Set(ByVal Value As Double)
            mvarCancelAccountNo = Value
        End Set
    End Property
    ''' <summary>
    ''' CancelCharges is a Decimal, like PANforCashAmount and TRFLimitForPAN. A 0 is stored as NULL
    ''' and read back as 0, so the two cannot be told apart once saved.
    ''' </summary>
    Public Property CancelCharges() As Decimal
        Get
            CancelCharges = mvarCancelCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCancelCharges = Value
        End Set
    End Property
    Public Property CancelChargesPLAc() As Double
        Get
            CancelChargesPLAc = mvarCancelChargesPLAc
        End Get
        Set(ByVal Value As Double)
            mvarCancelChargesPLAc = Value
        End Set
    End Property
    Public Property GenerateCancelEntry() As Short
        Get
            GenerateCancelEntry = mvarGenerateCancelEntry
        End Get
        Set(ByVal Value As Short)
            mvarGenerateCancelEntry = Value
        End Set
    End Property

    Public Property PANforCashAmount() As Decimal
        Get
            PANforCashAmount = mvarPANforCashAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPANforCashAmount = Value
        End Set
    End Property
    Public Property ProtectionNoApplicable() As Short
        Get
            ProtectionNoApplicable = mvarProtectionNoApplicable
        End Get
        Set(ByVal Value As Short)
            mvarProtectionNoApplicable = Value
        End Set
    End Property
    Public Property BranchwiselimitCheck() As Short
        Get
            BranchwiselimitCheck = mvarBranchwiselimitCheck
        End Get
        Set(ByVal Value As Short)
            mvarBranchwiselimitCheck = Value
        End Set
    End Property
    Public Property HYBaltransferToHO() As Short
        Get
            HYBaltransferToHO = mvarHYBaltransferToHO
        End Get
        Set(ByVal Value As Short)
            mvarHYBaltransferToHO = Value
        End Set
    End Property
    Public Property BCLapsePeriod() As Integer
        Get
            BCLapsePeriod = mvarBCLapsePeriod
        End Get
        Set(ByVal Value As Integer)
            mvarBCLapsePeriod = Value
        End Set
    End Property
    ''' <summary>
    ''' IsValid requires this account only for remittance type 5, where it must be a general-ledger
    ''' account. A value of 0 is reported with Msg1261.
    ''' </summary>
    Public Property BCLapseGLAccountNo() As Double
        Get
            BCLapseGLAccountNo = mvarBCLapseGLAccountNo
        End Get
        Set(ByVal Value As Double)
            mvarBCLapseGLAccountNo = Value
        End Set
    End Property
    Public Property CreditSchNo() As String
        Get
            CreditSchNo = mvarCreditSchNo
        End Get
        Set(ByVal Value As String)
            mvarCreditSchNo = Value
        End Set
    End Property
    Public Property DebitSchNo() As String
        Get
            DebitSchNo = mvarDebitSchNo
        End Get
        Set(ByVal Value As String)
            mvarDebitSchNo = Value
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
    Public Property TRFLimitForPAN() As Decimal
        Get
            TRFLimitForPAN = mvarTRFLimitForPAN
        End Get
        Set(ByVal Value As Decimal)
            mvarTRFLimitForPAN = Value
        End Set
    End Property
    Public Property IsPayslip() As Boolean
        Get
            IsPayslip = mvarblnIsPaySlip
        End Get
        Set(ByVal value As Boolean)
            mvarblnIsPaySlip = value
        End Set
    End Property
    Public Property ProtectionNoAtPrint() As Byte
        Get
            ProtectionNoAtPrint = mvarProtectionNoAtPrint
        End Get
        Set(ByVal value As Byte)
            mvarProtectionNoAtPrint = value
        End Set
    End Property
    Public Property CheckTrndateForPay() As Byte
        Get
            CheckTrndateForPay = mvarCheckTrndateForPay
        End Get
        Set(ByVal value As Byte)
            mvarCheckTrndateForPay = value
        End Set
    End Property
    ''' <summary>
    ''' Head-office table shared by GetRecord, FillProperties, FillRs, RecordChanges and
    ''' InsertUpdateRecord, which all work on Rows(0) only. GetAcListForTransaction also assigns it,
    ''' which replaces any record GetRecord loaded.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row handle that FillProperties and RecordChanges point at rsMain.Rows(0) before reading
    ''' fields.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties and turns each NULL into 0, "" or False. rsMain
    ''' must hold at least one row, otherwise Rows(0) throws and the error is rethrown through
    ''' LANVOVEXError. IIf returns Object, so each value is converted to the property's type on
    ''' assignment. For example, a NULL BCLapsePeriod becomes 0 and a stored 30 stays 30.
    ''' </summary>
    Private Sub FillProperties()
        Try


            dr = rsMain.Rows(0)
            ' Text fields default to "", numbers to 0 and IsPayslip to False. These are the same
            ' values FillRs turns back into NULL, apart from the three fields FillRs stores
            ' unchanged at the end.
            Description = IIf(IsDBNull(dr.Item("Description")), "", dr.Item("Description"))
            RemitType = IIf(IsDBNull(dr.Item("Type")), 0, dr.Item("Type"))
            AccountCode = IIf(IsDBNull(dr.Item("AccountCode")), 0, dr.Item("AccountCode"))
            CommissionPLAC = IIf(IsDBNull(dr.Item("CommissionPLAC")), 0, dr.Item("CommissionPLAC"))
            ExchangePLAC = IIf(IsDBNull(dr.Item("ExchangePLAC")), 0, dr.Item("ExchangePLAC"))
            SUBTRCODE = IIf(IsDBNull(dr.Item("SubTrCode")), "", dr.Item("SubTrCode"))
            CancelAccountNo = IIf(IsDBNull(dr.Item("CancelAccountNo")), 0, dr.Item("CancelAccountNo"))
            CancelCharges = IIf(IsDBNull(dr.Item("CancelCharges")), 0, dr.Item("CancelCharges"))
            CancelChargesPLAc = IIf(IsDBNull(dr.Item("CancelChargesPLAc")), 0, dr.Item("CancelChargesPLAc"))
            GenerateCancelEntry = IIf(IsDBNull(dr.Item("GenerateCancelEntry")), 0, dr.Item("GenerateCancelEntry"))
            PANforCashAmount = IIf(IsDBNull(dr.Item("PANforCashAmount")), 0, dr.Item("PANforCashAmount"))
            ProtectionNoApplicable = IIf(IsDBNull(dr.Item("ProtectionNoApplicable")), 0, dr.Item("ProtectionNoApplicable"))
            BranchwiselimitCheck = IIf(IsDBNull(dr.Item("BranchwiselimitCheck")), 0, dr.Item("BranchwiselimitCheck"))
            HYBaltransferToHO = IIf(IsDBNull(dr.Item("HYBaltransferToHO")), 0, dr.Item("HYBaltransferToHO"))
            BCLapsePeriod = IIf(IsDBNull(dr.Item("BCLapsePeriod")), 0, dr.Item("BCLapsePeriod"))
            BCLapseGLAccountNo = IIf(IsDBNull(dr.Item("BCLapseGLAccountNo")), 0, dr.Item("BCLapseGLAccountNo"))
            CreditSchNo = IIf(IsDBNull(dr.Item("CreditSchNo")), "", dr.Item("CreditSchNo"))
            DebitSchNo = IIf(IsDBNull(dr.Item("DebitSchNo")), "", dr.Item("DebitSchNo"))
            DDBCPrintReq = IIf(IsDBNull(dr.Item("DDBCPrintReq")), 0, dr.Item("DDBCPrintReq"))
            TRFLimitForPAN = IIf(IsDBNull(dr.Item("TRFLimitForPAN")), 0, dr.Item("TRFLimitForPAN"))
            IsPayslip = IIf(IsDBNull(dr.Item("IsPayslip")), False, dr.Item("IsPayslip"))
            ProtectionNoAtPrint = IIf(IsDBNull(dr.Item("ProtectionNoAtPrint")), 0, dr.Item("ProtectionNoAtPrint"))
            CheckTrndateForPay = IIf(IsDBNull(dr.Item("CheckTrndateForPay")), 0, dr.Item("CheckTrndateForPay"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties for Rows(0). Zero numbers and empty strings become NULL, so a
    ''' CancelCharges of 0 is saved as NULL and FillProperties reads it back as 0. Nothing reaches
    ''' the database here; InsertUpdateRecord hands rsMain to the data layer afterwards.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Description") = IIf(Description = "", DBNull.Value, Description)
                .Rows(0)("Type") = IIf(RemitType = 0, DBNull.Value, RemitType)
                .Rows(0)("AccountCode") = IIf(AccountCode = 0, DBNull.Value, AccountCode)
                .Rows(0)("CommissionPLAC") = IIf(CommissionPLAC = 0, DBNull.Value, CommissionPLAC)
                .Rows(0)("ExchangePLAC") = IIf(ExchangePLAC = 0, DBNull.Value, ExchangePLAC)
                .Rows(0)("SubTrCode") = IIf(SUBTRCODE = "", DBNull.Value, SUBTRCODE)
                .Rows(0)("CancelAccountNo") = IIf(CancelAccountNo = 0, DBNull.Value, CancelAccountNo)
                .Rows(0)("CancelCharges") = IIf(CancelCharges = 0, DBNull.Value, CancelCharges)
                .Rows(0)("CancelChargesPLAc") = IIf(CancelChargesPLAc = 0, DBNull.Value, CancelChargesPLAc)
                .Rows(0)("GenerateCancelEntry") = IIf(GenerateCancelEntry = 0, DBNull.Value, GenerateCancelEntry)
                .Rows(0)("PANforCashAmount") = IIf(PANforCashAmount = 0, DBNull.Value, PANforCashAmount)
                .Rows(0)("ProtectionNoApplicable") = IIf(ProtectionNoApplicable = 0, DBNull.Value, ProtectionNoApplicable)
                .Rows(0)("BranchwiselimitCheck") = IIf(BranchwiselimitCheck = 0, DBNull.Value, BranchwiselimitCheck)
                .Rows(0)("HYBaltransferToHO") = IIf(HYBaltransferToHO = 0, DBNull.Value, HYBaltransferToHO)
                .Rows(0)("BCLapsePeriod") = IIf(BCLapsePeriod = 0, DBNull.Value, BCLapsePeriod)
                .Rows(0)("BCLapseGLAccountNo") = IIf(BCLapseGLAccountNo = 0, DBNull.Value, BCLapseGLAccountNo)
                .Rows(0)("CreditSchNo") = IIf(CreditSchNo = "", DBNull.Value, CreditSchNo)
                .Rows(0)("DebitSchNo") = IIf(DebitSchNo = "", DBNull.Value, DebitSchNo)
                .Rows(0)("DDBCPrintReq") = IIf(DDBCPrintReq = 0, DBNull.Value, DDBCPrintReq)
                .Rows(0)("TRFLimitForPAN") = IIf(TRFLimitForPAN = 0, DBNull.Value, TRFLimitForPAN)
                ' These three fields are assigned directly, so False and 0 are kept as values and
                ' not mapped to NULL.
                .Rows(0)("IsPayslip") = IsPayslip
                .Rows(0)("ProtectionNoAtPrint") = ProtectionNoAtPrint
                .Rows(0)("CheckTrndateForPay") = CheckTrndateForPay
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Branch-level settings. GetRecord fills it for a real branch, and InsertUpdateRecord saves
    ''' through it when its BranchCode is above 0 and not 9999. IsValidFinal, IsValidInstrAlpha_No
    ''' and isStockAvailable read its instrument, limit and branch fields.
    ''' </summary>
    Public RemitBrParam As New bRemitBrParameters
    ''' <summary>
    ''' Holds the account most recently loaded by CheckAccount. It is created only in IsValid, so
    ''' CheckAccount and IsValidAccount need IsValid to have run on this object first.
    ''' </summary>
    Private objAccounts As bAccounts
    ''' <summary>
    ''' Returns True when the head-office row exists and, for a BranchID other than 0 or 9999, the
    ''' branch row also loads through RemitBrParam. For example, GetRecord(0, type, 12345) with a
    ''' stored row returns True. GetRecord(7, type, 12345) with a head-office row but no branch-7
    ''' row returns False, although the properties were already filled. With no head-office row it
    ''' returns False and leaves the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal RemitType As RemittanceParam, ByVal Acno As Double) As Boolean
        Try
            rsMain = New dRemitParameters().GetRecord(RemitType, Acno)
            ' An empty result leaves the function False and skips FillProperties, whose Rows(0)
            ' needs a row.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                ' Both 0 and 9999 mean head office here, so no branch row is read and RemitBrParam
                ' keeps whatever it already held.
                If BranchID <> 9999 And BranchID <> 0 Then
                    If (RemitBrParam.GetRecord(BranchID, RemitType, Acno)) Then
                        GetRecord = True
                        ' The snapshot is taken only when a branch row is found, so a head-office
                        ' load leaves the previous pair untouched.
                        OldInstruAlpha = RemitBrParam.InstrumentAlpha
                        OldInstruNo = RemitBrParam.InstrumentNumber
                        ' IsValid's result is not used here. It is called to fill the account-name
                        ' properties, and it also leaves its messages in ErrorStr.
                        IsValid()
                    End If
                Else
                    GetRecord = True
                    IsValid()
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

#Region " GetList Function "

    ''' <summary>
    ''' Returns the parameter list for the given type straight from the data layer as a DataTable.
    ''' </summary>
    Public Function GetList(ByVal RemitType As RemittanceParam, ByVal acno As Double) As DataTable
        Try
            Return New dRemitParameters().GetList(RemitType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns the list as one string built by GetStrings with "^" and "|" as separators. If the
    ''' type has no rows the function value is never assigned, so it returns Nothing.
    ''' </summary>
    Public Function GetList(ByRef RemitType As RemittanceParam) As String
        Try
            Dim dt As DataTable
            dt = New dRemitParameters().GetList(RemitType)
            If dt.Rows.Count <> 0 Then
                GetList = GetStrings(dt, "^", "|")
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves either the head-office row or the branch row, chosen by RemitBrParam.BranchCode. A
    ''' code of 0 saves rsMain, a code above 0 other than 9999 saves RemitBrParam, and any other
    ''' code saves nothing and returns False. LastCorrectionOpr and CorrectedNode are read here for
    ''' change history and copied onto the branch object, so they hold whatever was set before the
    ''' call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim dRemitParam As New dRemitParameters
            Dim blnOK As Boolean
            ' On Insert, or when nothing has been loaded yet, GetRecord with branch 0 reads the
            ' head-office table, so rsMain exists with the columns that NewRow and FillRs need. If
            ' a row for this type and account is already stored, FillProperties copies it over the
            ' current property values at this point. Delete skips this step and reloads below.
            If (rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert) And Not UpdateMode = DataUpdateEnum.Delete Then
                GetRecord(0, RemitType, AccountCode)
            End If
            ' A BranchCode of 0 selects the head-office table as the save target.
            If RemitBrParam.BranchCode = 0 Then
                If (UpdateMode = DataUpdateEnum.Insert) Then
                    ' FillRs writes only Rows(0), so the added row receives the property values
                    ' when the loaded table came back empty.
                    rsMain.Rows.Add(rsMain.NewRow)
                ElseIf UpdateMode = DataUpdateEnum.Delete Then
                    ' Delete reloads the stored row, so RecordChanges compares the database values
                    ' with the current properties before the table goes to the data layer.
                    rsMain = New dRemitParameters().GetRecord(RemitType, AccountCode)
                    RecordChanges()
                End If
                FillRs()
                ' Only the table is passed, not UpdateMode, so how the row is applied is decided
                ' by dRemitParameters from the table itself.
                blnOK = dRemitParam.InsertUpdateRecord(rsMain)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' An Insert adds one branch-9999 history entry for the new type and account. The
                ' entry is written on this path even when the branch save below does the storing,
                ' and whatever blnOK holds.
                ADDChangeHistory(9999, "RemitParameters", "Type", CStr(RemitType), _
                                        "New Type and Account " & CStr(RemitType) & "-" & CStr(mvarAccountCode), _
                                     mvarAccountCode, RemitType, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, RemitType)
            End If
            ' The branch object receives the head-office key and the audit fields before its own
            ' InsertUpdateRecord runs with the same UpdateMode.
            If RemitBrParam.BranchCode > 0 And RemitBrParam.BranchCode <> 9999 Then
                With RemitBrParam
                    .RemitType = RemitType
                    .AccountCode = AccountCode
                    .LastCorrectionOpr = LastCorrectionOpr
                    .CorrectedNode = CorrectedNode
                    blnOK = .InsertUpdateRecord(UpdateMode)
                End With
            End If
            ' The result comes from the last save that ran. For example, a head-office save
            ' returning True gives True, while a BranchCode of 9999 runs neither save and leaves
            ' blnOK False.
            If blnOK Then InsertUpdateRecord = True Else InsertUpdateRecord = False
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, CStr(InsertUpdateRecord), gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks the main account and the type-specific accounts and resolves their names. Any failed
    ''' check makes the result False, but the remaining checks still run, so ErrorStr ends up
    ''' holding every message at once. For type 1 it checks commission, exchange and cancel charges
    ''' and requires a cancel account. Types 2 and 3 check commission and exchange. Type 5 checks
    ''' commission and cancel charges and requires a lapse account. Any other type checks only the
    ''' main account.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            IsValid = True
            ErrorStr = ""
            mvarGLAcName = ""
            mvarCommPLAcName = ""
            mvarCancAcName = ""
            mvarCancChgAcName = ""
            mvarCommPLAcName = ""
            mvarExchPLAcName = ""
            ' A fresh bAccounts on each run. CheckAccount loads each account into it, so the Name
            ' read right after a check belongs to that account.
            objAccounts = New bAccounts
            If (AccountCode = 0) Then
                IsValid = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1259") & vbNewLine  'Enter the Account Number
            Else
                ' IsValidAccount adds its own messages and also requires the main account to be a
                ' general-ledger account of the nature the remittance type needs.
                If (IsValidAccount(AccountCode, RemitType)) Then
                    mvarGLAcName = objAccounts.Name
                Else
                    IsValid = False
                End If
            End If
            ' Val turns the Short into a number for the ranges below; a type of 0 or 4 matches no
            ' case.
            Select Case Val(RemitType)
                Case 1 To 3, 5
                    ' Optional accounts such as commission, exchange and cancel charges are
                    ' checked only when above 0. A 0 means none is set and is not an error.
                    If CommissionPLAC > 0 Then
                        If (CheckAccount(CommissionPLAC, GLPLTypeEnum.ProfitAndLoss)) Then
                            mvarCommPLAcName = objAccounts.Name
                        Else
                            IsValid = False
                        End If
                    End If
                    ' Type 5 skips this block, so ExchangePLAC is never checked for it.
                    If Not RemitType = 5 Then
                        If ExchangePLAC > 0 Then
                            If (CheckAccount(ExchangePLAC, GLPLTypeEnum.ProfitAndLoss)) Then
                                mvarExchPLAcName = objAccounts.Name
                            Else
                                IsValid = False
                            End If
                        End If
                    End If
                    ' The cancel-charge profit-and-loss account is checked for types 1 and 5 only.
                    If RemitType = 1 Or RemitType = 5 Then
                        If CancelChargesPLAc > 0 Then
                            If (CheckAccount(CancelChargesPLAc, GLPLTypeEnum.ProfitAndLoss)) Then
                                mvarCancChgAcName = objAccounts.Name
                            Else
                                IsValid = False
                            End If
                        End If
                    End If
                    If RemitType = 1 Then
                        ' For type 1 the cancel account is required, so 0 gives Msg1260. A set
                        ' value must be a general-ledger account.
                        If CancelAccountNo > 0 Then
                            If (CheckAccount(CancelAccountNo, GLPLTypeEnum.GeneralLedger)) Then
                                mvarCancAcName = objAccounts.Name
                            Else
                                IsValid = False
                            End If
                        Else
                            IsValid = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1260") & vbNewLine  'Enter Cancel Account Number
                        End If
                    End If
                    If RemitType = 5 Then
                        ' Type 5 applies the same rule to the lapse account, where 0 gives
                        ' Msg1261.
                        If BCLapseGLAccountNo > 0 Then
                            If (CheckAccount(BCLapseGLAccountNo, GLPLTypeEnum.GeneralLedger)) Then
                                mvarLapseAcName = objAccounts.Name
                            Else
                                IsValid = False
                            End If
                        Else
                            IsValid = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1261") & vbNewLine  'Enter Lapse Account Number
                        End If
                    End If
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Status codes 9, 2 and 8 fail and add a message formatted with iAcno. Any other status passes
    ''' with True.
    ''' </summary>
    Private Function IsValidAccountStatus(ByVal iAcno As Double, ByVal iStatus As Short) As Boolean
        Try
            Dim blnOK As Boolean = True
            Select Case iStatus
                Case 9
                    blnOK = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1262"), iAcno) & vbNewLine    'Account no has moved to HO
                Case 2
                    blnOK = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1263"), iAcno) & vbNewLine  'Account no has been closed.
                Case 8
                    blnOK = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1264"), iAcno) & vbNewLine  'Account no has been transferred
            End Select
            IsValidAccountStatus = blnOK
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, CStr(IsValidAccountStatus), gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Asks the data layer whether a row for this type, account and branch already exists, and
    ''' returns its answer as given.
    ''' </summary>
    Public Function CheckDuplicateRmParam(ByVal RemitType As RemittanceParam, ByVal Acno As Double, ByVal lgBranchId As Integer) As Boolean
        Try
            Return New dRemitParameters().CheckDuplicateRmParam(RemitType, Acno, lgBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateRmParam", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False with a message in these cases: iAcno is 0, it is not a general-ledger account,
    ''' or its GLPL.AccountNature does not fit the type. The required natures are
    ''' TypeOfAccount.OperativeAccount for DemandDraft, SBAccount for BC, Receipts_Payments for
    ''' PayOrder and OtherBankPO, and TTAccount for Telegraphic_Transfer. Other types pass once the
    ''' general-ledger check does. It relies on the objAccounts created by IsValid and sets
    ''' mvarGLAcName as a side effect.
    ''' </summary>
    Public Function IsValidAccount(ByVal iAcno As Double, ByVal iRemitType As RemittanceParam) As Boolean
        Try
            If iAcno = 0 Then
                IsValidAccount = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1108") & vbNewLine     'Enter the Account Number
                Exit Function
            Else
                ' Starts as True, so types without a nature rule pass after the general-ledger
                ' check.
                IsValidAccount = True
                ' objAccounts now holds iAcno, so GLPL.AccountNature below refers to this account.
                If (CheckAccount(iAcno, GLPLTypeEnum.GeneralLedger)) Then
                    mvarGLAcName = objAccounts.Name
                    ' iRemitType is compared by enum member here, unlike the numeric cases used in
                    ' IsValid.
                    Select Case iRemitType
                        Case RemittanceParam.DemandDraft
                            If objAccounts.GLPL.AccountNature <> TypeOfAccount.OperativeAccount Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1268") & vbNewLine  'First Account should be an Operative Account
                                Exit Function
                            End If
                        Case RemittanceParam.BC
                            If (objAccounts.GLPL.AccountNature <> TypeOfAccount.SBAccount) Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1269") & vbNewLine
                                Exit Function
                            End If
                        Case RemittanceParam.PayOrder, RemittanceParam.OtherBankPO
                            If objAccounts.GLPL.AccountNature <> TypeOfAccount.Receipts_Payments Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1270") 'First Account should be an Receipt/Payment Account 
                            End If
                        Case RemittanceParam.Telegraphic_Transfer
                            If objAccounts.GLPL.AccountNature <> TypeOfAccount.TTAccount Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & "Account is not a TT Account"
                            End If
                    End Select
                Else
                    IsValidAccount = False
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Loads iAcno into objAccounts and checks that it is a GL/PL account (base type 1) of the
    ''' kind asked for: AcType 1 is a general-ledger account, AcType 2 a profit-and-loss account.
    ''' </summary>
    Private Function CheckAccount(ByVal iAcno As Double, ByVal iGLPLType As GLPLTypeEnum) As Boolean
        Try
            CheckAccount = False
            ' A number that does not load gives Msg0171 and returns False without the type check.
            If Not objAccounts.GetRecord(iAcno) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0171") & vbNewLine 'Invalid Account Number
                Exit Function
            End If
            ' The account needs BaseType 1 and the matching AcType. For example, an account with
            ' BaseType 1 and AcType 2 fails with the general-ledger message when checked as
            ' GeneralLedger, and the same account passes when checked as ProfitAndLoss.
            If objAccounts.BaseType <> 1 Or objAccounts.AcType <> iGLPLType Then
                If iGLPLType = GLPLTypeEnum.GeneralLedger Then
                    ErrorStr = ErrorStr & "Account " & iAcno & " is not a General Ledger Account" & vbNewLine
                Else
                    ErrorStr = ErrorStr & "Account " & iAcno & " is not a Profit and Loss Account" & vbNewLine
                End If
                Exit Function
            End If
            CheckAccount = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAccount", gModuleName)
        End Try
    End Function
    Public Function SaveAll()

    End Function
    ''' <summary>
    ''' Batch number shared by every change-history entry of one RecordChanges run, set from
    ''' GetCorrectionBatchID at its start.
    ''' </summary>
    Public iBatchID As Integer

    ''' <summary>
    ''' Checks the branch instrument settings in RemitBrParam for the DemandDraft and BC types. Any
    ''' other RemitType returns True with an empty ErrorStr. Each message ends in "|" rather than a
    ''' new line.
    ''' </summary>
    Public Function IsValidFinal(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            IsValidFinal = True
            Dim DDDPOD As New dTrnRemitDetails
            ErrorStr = ""

            ' All checks below read the branch object; only RemitType comes from this object's own
            ' properties.
            With RemitBrParam
                Select Case RemitType
                    Case RemittanceParam.DemandDraft
                        If .InstrumentNumber = 0 Then
                            IsValidFinal = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1272") & "|" 'Instrument Number not found
                        End If
                        ' For example, MaxIssueAmount 50000 with MaxAmountCashIssue 60000 fails
                        ' the next check, while 50000 with 20000 passes.
                        If .MaxIssueAmount = 0 Then
                            IsValidFinal = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1273") & "|" 'Max Issue Amount cannot be Zero
                        End If
                        If .MaxAmountCashIssue > .MaxIssueAmount Then
                            IsValidFinal = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1274") & "|" 'Max Amount Cash Issue cannot be greater than Max Issue Amount
                        End If
                        ' The stock and issue-range checks need both an alpha and a positive
                        ' number. For DemandDraft a blank alpha skips them without an error, while
                        ' BC reports a blank alpha with Msg1271.
                        If Not .InstrumentAlpha = "" And .InstrumentNumber > 0 Then
                            If Not isStockAvailable() Then
                                'Stock not available 
                                IsValidFinal = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1275") & "|"
                            Else
                                ' Only an instrument that differs in alpha or number from the pair
                                ' GetRecord loaded is checked against issued numbers, so unchanged
                                ' settings skip the issued-range check.
                                If Not .InstrumentAlpha = OldInstruAlpha Or Not .InstrumentNumber = OldInstruNo Then
                                    If (Not IsValidInstrAlpha_No()) Then IsValidFinal = False
                                End If
                            End If
                        End If
                    Case RemittanceParam.BC
                        If .InstrumentAlpha = "" Then
                            IsValidFinal = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1271") & "|" 'Invalid Instrument Alphabet
                        End If
                        If .InstrumentNumber = 0 Then
                            IsValidFinal = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1272") & "|"    'Instrument Number not found
                        End If
                        If Not .InstrumentAlpha = "" And .InstrumentNumber > 0 Then
                            ' Same stock and issued-range sequence as DemandDraft, but with the BC
                            ' stock message Msg1276.
                            If Not isStockAvailable() Then
                                'Stock not available 
                                IsValidFinal = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1276") & "|"     'BC Stock not available
                            Else
                                If Not .InstrumentAlpha = OldInstruAlpha Or Not .InstrumentNumber = OldInstruNo Then
                                    If (Not IsValidInstrAlpha_No()) Then IsValidFinal = False
                                End If
                            End If
                        End If
                End Select
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidFinal", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Rejects an instrument number that falls inside an already issued range for the same alpha
    ''' and branch. The first pair of lookups uses this object's AccountCode; the second uses
    ''' RemitBrParam's account and type through GetMin_MaxInstrNoExcludeGivenAc. For example, bounds
    ''' of 100001 and 100250 with InstrumentNumber 100200 give Msg1277, while bounds of 0 and 0 with
    ''' 100300 pass.
    ''' </summary>
    Private Function IsValidInstrAlpha_No() As Boolean
        Try
            IsValidInstrAlpha_No = True
            Dim iMinIseNo, iMaxIssNo As Integer
            Dim DDDPOD As New dTrnRemitDetails
            With RemitBrParam
                ' The call with 1 fills iMinIseNo and the call with 2 fills iMaxIssNo, for this
                ' alpha, branch and head-office AccountCode.
                iMinIseNo = DDDPOD.GetMin_MaxInstrNoForDD_PO(.InstrumentAlpha, RemitBrParam.BranchCode, AccountCode, 1)
                iMaxIssNo = DDDPOD.GetMin_MaxInstrNoForDD_PO(.InstrumentAlpha, RemitBrParam.BranchCode, AccountCode, 2)
                ' The first range counts only when both bounds are above 0.
                If (iMinIseNo > 0 And iMaxIssNo > 0) Then
                    If .InstrumentNumber >= iMinIseNo And .InstrumentNumber <= iMaxIssNo Then
                        IsValidInstrAlpha_No = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1277") & "|"  ' Instrument No: Already Issued
                    End If
                End If
                iMinIseNo = DDDPOD.GetMin_MaxInstrNoExcludeGivenAc(.InstrumentAlpha, .BranchCode, .AccountCode, .RemitType, 1)
                iMaxIssNo = DDDPOD.GetMin_MaxInstrNoExcludeGivenAc(.InstrumentAlpha, .BranchCode, .AccountCode, .RemitType, 2)
                ' This range is used as returned. With bounds of 0 and 0, any positive
                ' InstrumentNumber lies outside it, and the method is reached only with a number
                ' above 0.
                If .InstrumentNumber >= iMinIseNo And .InstrumentNumber <= iMaxIssNo Then
                    IsValidInstrAlpha_No = False
                    'Already Issued
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1278") & "|"
                    Exit Function
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidInstrAlpha_No", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Asks dDDPOBranchStock whether stock exists for the branch, instrument alpha and number. It
    ''' passes 1 when RemitBrParam.RemitType is DemandDraft and 2 for any other type.
    ''' </summary>
    Private Function isStockAvailable() As Boolean
        Try
            Return New dDDPOBranchStock().stockExists(RemitBrParam.BranchCode, IIf(RemitBrParam.RemitType = RemittanceParam.DemandDraft, 1, 2), RemitBrParam.InstrumentAlpha, RemitBrParam.InstrumentNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, CStr(isStockAvailable), gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces rsMain with the account list for the type, so a record loaded by GetRecord is no
    ''' longer in rsMain afterwards. Returns the rows joined by GetStrings with "^" and "|", or
    ''' Nothing when the list is empty.
    ''' </summary>
    Public Function GetAcListForTransaction(ByVal pRemitType As RemittanceParam) As String
        Try
            rsMain = New dRemitParameters().GetAcListForTransaction(pRemitType)
            If rsMain.Rows.Count <> 0 Then
                Return GetStrings(rsMain, "^", "|")
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForTransaction", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the delete for this type and account to the data layer. This method writes no
    ''' change-history entry.
    ''' </summary>
    Public Function DeleteRemitParameters(ByRef RemitType As RemittanceParam, ByVal AcNo As Double, Optional ByRef sQuery As Object = Nothing) As Boolean
        Try
            Return New dRemitParameters().DeleteRemitParameters(RemitType, AcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, CStr(isStockAvailable()), gModuleName)
        End Try
    End Function

#Region "Changes Property"
    ''' <summary>
    ''' RecordChanges sets this True when any compared value differs. Nothing here resets it, so
    ''' once True it stays True for the life of the object.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Operator and node written into change history, and copied onto RemitBrParam by
    ''' InsertUpdateRecord before the branch save.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    Public AddEdit As AcAddEditEnum
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Compares the stored Rows(0) of rsMain with the current properties and adds one
    ''' bChangeHistory entry per differing field. All entries share a new batch number and the
    ''' working date of branch 9999. NULLs are read with the same defaults as FillProperties, so a
    ''' stored NULL equals a property of 0 or "". For example, a NULL CancelCharges compared with 0
    ''' adds nothing, and compared with 25 adds one entry with old 0 and new 25.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim HOBranchID As Short = 9999
            ' The head-office working date is fetched once and stamped on every entry of the
            ' batch.
            Dim WorkingDate As Object = FetchWorkingDate(HOBranchID)
            ' Drawing the batch number before the comparisons groups all entries of this run under
            ' one value.
            iBatchID = GetCorrectionBatchID()
            With rsMain
                dr = rsMain.Rows(0)
                Dim OldDescription As String = IIf(IsDBNull(dr.Item("Description")), "", dr.Item("Description"))
                Dim OldType As Short = IIf(IsDBNull(dr.Item("Type")), 0, dr.Item("Type"))
                Dim OldAccountCode As Double = IIf(IsDBNull(dr.Item("AccountCode")), 0, dr.Item("AccountCode"))
                Dim OldCommissionPLAC As Double = IIf(IsDBNull(dr.Item("CommissionPLAC")), 0, dr.Item("CommissionPLAC"))
                Dim OldExchangePLAC As Double = IIf(IsDBNull(dr.Item("ExchangePLAC")), 0, dr.Item("ExchangePLAC"))
                Dim OldSubTrCode As String = IIf(IsDBNull(dr.Item("SubTrCode")), "", dr.Item("SubTrCode"))
                Dim OldCancelAccountNo As Double = IIf(IsDBNull(dr.Item("CancelAccountNo")), 0, dr.Item("CancelAccountNo"))
                Dim OldCancelCharges As Decimal = IIf(IsDBNull(dr.Item("CancelCharges")), 0, dr.Item("CancelCharges"))
                Dim OldCancelChargesPLAc As Double = IIf(IsDBNull(dr.Item("CancelChargesPLAc")), 0, dr.Item("CancelChargesPLAc"))
                Dim OldGenerateCancelEntry As Short = IIf(IsDBNull(dr.Item("GenerateCancelEntry")), 0, dr.Item("GenerateCancelEntry"))
                Dim OldPANforCashAmount As Decimal = IIf(IsDBNull(dr.Item("PANforCashAmount")), 0, dr.Item("PANforCashAmount"))
                Dim OldProtectionNoApplicable As Short = IIf(IsDBNull(dr.Item("ProtectionNoApplicable")), 0, dr.Item("ProtectionNoApplicable"))
                Dim OldBranchwiselimitCheck As Short = IIf(IsDBNull(dr.Item("BranchwiselimitCheck")), 0, dr.Item("BranchwiselimitCheck"))
                Dim OldHYBaltransferToHO As Short = IIf(IsDBNull(dr.Item("HYBaltransferToHO")), 0, dr.Item("HYBaltransferToHO"))
                Dim OldBCLapsePeriod As Integer = IIf(IsDBNull(dr.Item("BCLapsePeriod")), 0, dr.Item("BCLapsePeriod"))
                Dim OldBCLapseGLAccountNo As Double = IIf(IsDBNull(dr.Item("BCLapseGLAccountNo")), 0, dr.Item("BCLapseGLAccountNo"))
                Dim OldCreditSchNo As String = IIf(IsDBNull(dr.Item("CreditSchNo")), "", dr.Item("CreditSchNo"))
                Dim OldDebitSchNo As String = IIf(IsDBNull(dr.Item("DebitSchNo")), "", dr.Item("DebitSchNo"))
                Dim OldDDBCPrintReq As Short = IIf(IsDBNull(dr.Item("DDBCPrintReq")), 0, dr.Item("DDBCPrintReq"))
                Dim OldTRFLimitForPAN As Decimal = IIf(IsDBNull(dr.Item("TRFLimitForPAN")), 0, dr.Item("TRFLimitForPAN"))
                Dim OldIsPaySlip As Boolean = IIf(IsDBNull(dr.Item("IsPayslip")), False, dr.Item("IsPayslip"))
                Dim OldProtectionNoAtPrint As Byte = IIf(IsDBNull(dr.Item("ProtectionNoAtPrint")), 0, dr.Item("ProtectionNoAtPrint"))
                Dim OldCheckTrndateForPay As Byte = IIf(IsDBNull(dr.Item("CheckTrndateForPay")), 0, dr.Item("CheckTrndateForPay"))
                ' The old instrument values start as Nothing and 0, so the pair kept from
                ' GetRecord is logged whenever it is set. VB compares a Nothing string as equal to
                ' "", so an empty alpha is not logged.
                Dim OldOldInstruAlpha As String = Nothing
                Dim OldOldInstruNo As Integer = 0

                ' Each AddChanges call passes the field name, the old and new values as text with
                ' readable labels, the account and type as keys, and the audit fields.
                Dim objChangeHistory As New bChangeHistory
                If (OldDescription <> Description) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "Description", OldDescription, "Old Description : " & OldDescription, Description, _
                                "New Description : " & Description, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldType <> RemitType) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "Type", CStr(OldType), "Old Type : " & OldType, CStr(RemitType), _
                                "New Type : " & RemitType, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldAccountCode <> AccountCode) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "AccountCode", CStr(OldAccountCode), "Old AccountCode : " & OldAccountCode, CStr(AccountCode), _
                                "New AccountCode : " & AccountCode, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldCommissionPLAC <> CommissionPLAC) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "CommissionPLAC", CStr(OldCommissionPLAC), "Old CommissionPLAC : " & OldCommissionPLAC, CStr(CommissionPLAC), _
                                "New CommissionPLAC : " & CommissionPLAC, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldExchangePLAC <> ExchangePLAC) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "ExchangePLAC", CStr(OldExchangePLAC), "Old ExchangePLAC : " & OldExchangePLAC, CStr(ExchangePLAC), _
                                "New ExchangePLAC : " & ExchangePLAC, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldSubTrCode <> SUBTRCODE) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "SubTrCode", OldSubTrCode, "Old SubTrCode : " & OldSubTrCode, SUBTRCODE, _
                                "New SubTrCode : " & SUBTRCODE, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldCancelAccountNo <> CancelAccountNo) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "CancelAccountNo", CStr(OldCancelAccountNo), "Old CancelAccountNo : " & OldCancelAccountNo, CStr(CancelAccountNo), _
                                "New CancelAccountNo : " & CancelAccountNo, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldCancelCharges <> CancelCharges) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "CancelCharges", CStr(OldCancelCharges), "Old CancelCharges : " & OldCancelCharges, CStr(CancelCharges), _
                                "New CancelCharges : " & CancelCharges, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldCancelChargesPLAc <> CancelChargesPLAc) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "CancelChargesPLAc", CStr(OldCancelChargesPLAc), "Old CancelChargesPLAc : " & OldCancelChargesPLAc, CStr(CancelChargesPLAc), _
                                "New CancelChargesPLAc : " & CancelChargesPLAc, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldGenerateCancelEntry <> GenerateCancelEntry) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "GenerateCancelEntry", CStr(OldGenerateCancelEntry), "Old GenerateCancelEntry : " & OldGenerateCancelEntry, CStr(GenerateCancelEntry), _
                                "New GenerateCancelEntry : " & GenerateCancelEntry, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldPANforCashAmount <> PANforCashAmount) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "PANforCashAmount", CStr(OldPANforCashAmount), "Old PANforCashAmount : " & OldPANforCashAmount, CStr(PANforCashAmount), _
                                "New PANforCashAmount : " & PANforCashAmount, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldProtectionNoApplicable <> ProtectionNoApplicable) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "ProtectionNoApplicable", CStr(OldProtectionNoApplicable), "Old ProtectionNoApplicable : " & OldProtectionNoApplicable, CStr(ProtectionNoApplicable), _
                                "New ProtectionNoApplicable : " & ProtectionNoApplicable, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldBranchwiselimitCheck <> BranchwiselimitCheck) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "BranchwiselimitCheck", CStr(OldBranchwiselimitCheck), "Old BranchwiselimitCheck : " & OldBranchwiselimitCheck, CStr(BranchwiselimitCheck), _
                                "New BranchwiselimitCheck : " & BranchwiselimitCheck, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldHYBaltransferToHO <> HYBaltransferToHO) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "HYBaltransferToHO", CStr(OldHYBaltransferToHO), "Old HYBaltransferToHO : " & OldHYBaltransferToHO, CStr(HYBaltransferToHO), _
                                "New HYBaltransferToHO : " & HYBaltransferToHO, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldBCLapsePeriod <> BCLapsePeriod) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "BCLapsePeriod", CStr(OldBCLapsePeriod), "Old BCLapsePeriod : " & OldBCLapsePeriod, CStr(BCLapsePeriod), _
                                "New BCLapsePeriod : " & BCLapsePeriod, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldBCLapseGLAccountNo <> BCLapseGLAccountNo) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "BCLapseGLAccountNo", CStr(OldBCLapseGLAccountNo), "Old BCLapseGLAccountNo : " & OldBCLapseGLAccountNo, CStr(BCLapseGLAccountNo), _
                                "New BCLapseGLAccountNo : " & BCLapseGLAccountNo, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldCreditSchNo <> CreditSchNo) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "CreditSchNo", OldCreditSchNo, "Old CreditSchNo : " & OldCreditSchNo, CreditSchNo, _
                                "New CreditSchNo : " & CreditSchNo, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldDebitSchNo <> DebitSchNo) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "DebitSchNo", OldDebitSchNo, "Old DebitSchNo : " & OldDebitSchNo, DebitSchNo, _
                                "New DebitSchNo : " & DebitSchNo, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldOldInstruAlpha <> OldInstruAlpha) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "OldInstruAlpha", OldOldInstruAlpha, "Old OldInstruAlpha : " & OldOldInstruAlpha, OldInstruAlpha, _
                                "New OldInstruAlpha : " & OldInstruAlpha, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldOldInstruNo <> OldInstruNo) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "OldInstruNo", CStr(OldOldInstruNo), "Old OldInstruNo : " & OldOldInstruNo, CStr(OldInstruNo), _
                                "New OldInstruNo : " & OldInstruNo, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldDDBCPrintReq <> DDBCPrintReq) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "DDBCPrintReq", CStr(OldDDBCPrintReq), "Old DDBCPrintReq : " & OldDDBCPrintReq, CStr(DDBCPrintReq), _
                                "New DDBCPrintReq : " & DDBCPrintReq, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldTRFLimitForPAN <> TRFLimitForPAN) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "TRFLimitForPAN", CStr(OldTRFLimitForPAN), "Old TRFLimitForPAN : " & OldTRFLimitForPAN, CStr(TRFLimitForPAN), _
                                "New TRFLimitForPAN : " & TRFLimitForPAN, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldIsPaySlip <> IsPayslip) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "IsPaySlip", CStr(OldIsPaySlip), "Old IsPaySlip : " & OldIsPaySlip, CStr(IsPayslip), _
                                "New IsPaySlip : " & IsPayslip, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldProtectionNoAtPrint <> ProtectionNoAtPrint) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "ProtectionNoAtPrint", CStr(OldProtectionNoAtPrint), "Old ProtectionNoAtPrint : " & OldProtectionNoAtPrint, CStr(ProtectionNoAtPrint), _
                                "New ProtectionNoAtPrint : " & ProtectionNoAtPrint, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
                If (OldCheckTrndateForPay <> CheckTrndateForPay) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(HOBranchID, iBatchID, "RemitParameters", "CheckTrndateForPay", CStr(OldCheckTrndateForPay), "Old CheckTrndateForPay : " & OldCheckTrndateForPay, CStr(CheckTrndateForPay), _
                                "New CheckTrndateForPay : " & CheckTrndateForPay, mvarAccountCode, RemitType, WorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, , , CorrectedNode)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the next ChangeHistoryBatchID running number. A failure is rethrown under the name
    ''' GetCorrectionBatchId.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim CorrectionNumber As New bRunningNumbers
        Try
            Return CorrectionNumber.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Passed to CheckAccount, which compares the value directly with objAccounts.AcType and picks
    ''' its error message by it.
    ''' </summary>
    Private Enum GLPLTypeEnum
        GeneralLedger = 1
        ProfitAndLoss = 2
    End Enum

#End Region


End Class
