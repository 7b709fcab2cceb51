' Loads one ledger account row through dGLPL into rsMain, copies its columns into properties, and
' writes edited properties back to the same row on save. GetRecord fills rsMain, the properties
' and the shadow credit and debit totals. Callers then change properties and call
' InsertUpdateRecord. When IsNewGLPLEntry_UPdate is set, InsertUpdateRecord logs each changed
' setting through bChangeHistory, saves the row via FillRs and dGLPL, and then inserts or updates
' branch copies through bBranchGLPL. FillProperties and FillRs keep the properties and Rows(0) in
' step, turning 0 into NULL and back for many columns. The remaining public functions pass
' straight through to dGLPL and rethrow any exception through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bGLPL
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Starts False and becomes True on the first Dispose. GetRecord and InsertUpdateRecord do not
    ''' read it, and they rebuild rsMain after disposal rather than refusing the call.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Errors from this class are reported under this module name, not under bGLPL.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGeneralLedger"


    ''' <summary>
    ''' Each field backs a property and maps to a column of Rows(0), except the shadow totals, which
    ''' come from GetShadowBalances.
    ''' </summary>
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Account numbers are held as Double. This value keys the shadow balance lookup, every change
    ''' history entry and the branch copies written after a save.
    ''' </summary>
    Private mvarAcNo As Double
    Private mvarcontraacno As Double
    Private mvarPendingClg As Decimal
    Private mvarDraftClg As Decimal
    Private mvarClearBalance As Decimal
    ''' <summary>
    ''' Short holds -32768 to 32767. A larger AccountNature column value fails the implicit
    ''' conversion in FillProperties, and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private mvaraccountnature As Short
    Private mvarNilBalInd As Short
    Private mvarMinBalance As Decimal
    Private mvarMaxBalance As Decimal
    Private mvarHasSubsidiary As Short
    Private mvarDayEndMinBal As Decimal
    Private mvarDayEndMaxBal As Decimal
    ''' <summary>
    ''' The two shadow totals live only in memory. FillRs never writes them to the row and
    ''' RecordChanges never compares them.
    ''' </summary>
    Private mvarShadowCr As Decimal
    Private mvarShadowDr As Decimal
    Private mvarOperatedByBranchCode As Integer
    Private mvarInterBranchAllowed As Short
    ''' <summary>
    ''' When True, InsertUpdateRecord records changed settings in the change history and writes the
    ''' branch copies. When False, it does neither.
    ''' </summary>
    Public IsNewGLPLEntry_UPdate As Boolean
    Public DispContraAcnoName As String
    Public DispContraAcnoCurr As String
    Public DispContraAcnoAlpha As String
    ''' <summary>
    ''' From here through mvarNameLocal, every setting is saved as NULL when it is 0 (or empty, for
    ''' the name), so 0 is the only way to clear one of them.
    ''' </summary>
    Private mvarBalanceSheetType As Integer
    Private mvarSubGroupAuto As Integer
    Private mvarOffsiteBalance As Integer
    Private mvarAllowBudgeting As Integer
    Private mvarSTaxApplicable As Short
    Private mvarStaxPattern As Integer
    Private mvarAllowCharges As Short
    ''' <summary>
    ''' Like AcNo and contraacno, this account number is a Double. FillRs saves a 0 here as NULL but
    ''' keeps a 0 in mvarBasePLAccount as 0.
    ''' </summary>
    Private mvarChargesPLAc As Double
    Private mvarTrnAllow As Integer
    Private mvarBalanceAllow As Integer
    Private mvarIsMonthlyIncomeGL As Short
    Private mvarIsNonMonetaryAc As Short
    Private mvarNameLocal As String
    ''' <summary>
    ''' The Byte fields take only 0 to 255. A column value outside that range makes the implicit
    ''' conversion in FillProperties throw. From this field down, FillRs stores the values
    ''' unchanged.
    ''' </summary>
    Private mvarfxpolicyapplicable As Byte
    Private mvarIsbudgetLimtApplicable As Byte
    Private mvarRefNo As String
    Private mvarBasePLAccount As Double
    Private mvarCheckPassingLimit As Short
    ''' <summary>
    ''' Both values are written into every change history entry, so set them before saving with
    ''' IsNewGLPLEntry_UPdate on.
    ''' </summary>
    Public Operator_Renamed, NodeId As Integer

    Public Property TrnAllow() As Integer
        Get
            Return mvarTrnAllow
        End Get
        Set(ByVal Value As Integer)
            mvarTrnAllow = Value
        End Set
    End Property
    Public Property BalanceAllow() As Integer
        Get
            Return mvarBalanceAllow
        End Get
        Set(ByVal Value As Integer)
            mvarBalanceAllow = Value
        End Set
    End Property
    ''' <summary>
    ''' Saved as it stands, so 0 stays 0. It is the branch key of every change history entry, while
    ''' branch copies use each branch's own code instead.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting AcNo loads nothing; call GetRecord to bring in the matching row. InsertUpdateRecord
    ''' writes whatever AcNo holds into Rows(0), so changing it after a load changes the Acno column
    ''' of that row.
    ''' </summary>
    Public Property AcNo() As Double
        Get
            Return mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as NULL when 0. It is also one of the values copied into each branch copy on save.
    ''' </summary>
    Public Property contraacno() As Double
        Get
            Return mvarcontraacno
        End Get
        Set(ByVal Value As Double)
            mvarcontraacno = Value
        End Set
    End Property
    Public Property PendingClg() As Decimal
        Get
            Return mvarPendingClg
        End Get
        Set(ByVal Value As Decimal)
            mvarPendingClg = Value
        End Set
    End Property

    Public Property DraftClg() As Decimal
        Get
            Return mvarDraftClg
        End Get
        Set(ByVal Value As Decimal)
            mvarDraftClg = Value
        End Set
    End Property
    Public Property ClearBalance() As Decimal
        Get
            Return mvarClearBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarClearBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Compared in RecordChanges and copied into branch copies, so a change here reaches both the
    ''' history and the branches when IsNewGLPLEntry_UPdate is set.
    ''' </summary>
    Public Property AccountNature() As Short
        Get
            Return mvaraccountnature
        End Get
        Set(ByVal Value As Short)
            mvaraccountnature = Value
        End Set
    End Property
    Public Property DayEndMinBal() As Decimal
        Get
            Return mvarDayEndMinBal
        End Get
        Set(ByVal Value As Decimal)
            mvarDayEndMinBal = Value
        End Set
    End Property
    Public Property DayEndMaxBal() As Decimal
        Get
            Return mvarDayEndMaxBal
        End Get
        Set(ByVal Value As Decimal)
            mvarDayEndMaxBal = Value
        End Set
    End Property

    Public Property NilBalInd() As Short
        Get
            Return mvarNilBalInd
        End Get
        Set(ByVal Value As Short)
            mvarNilBalInd = Value
        End Set
    End Property

    Public Property Minbalance() As Decimal
        Get
            Return mvarMinBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarMinBalance = Value
        End Set
    End Property

    Public Property MaxBalance() As Decimal
        Get
            Return mvarMaxBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' FillProperties and FillRs read and write mvarHasSubsidiary directly rather than through this
    ''' property. The result is the same because the accessors only pass the value through.
    ''' </summary>
    Public Property HasSubsidiary() As Short
        Get
            Return mvarHasSubsidiary
        End Get
        Set(ByVal Value As Short)
            mvarHasSubsidiary = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only: filled by GetRecord and reset to 0 when no account is found.
    ''' </summary>
    Public ReadOnly Property ShadowCr() As Decimal
        Get
            Return mvarShadowCr
        End Get

    End Property
    ''' <summary>
    ''' Filled by the same GetShadowBalances call as ShadowCr in GetRecord, and reset to 0 together
    ''' with it.
    ''' </summary>
    Public ReadOnly Property ShadowDr() As Decimal
        Get
            Return mvarShadowDr
        End Get
    End Property
    ''' <summary>
    ''' Stored as it stands, so 0 stays 0. This differs from OperatedByBranchCode below, whose 0 is
    ''' saved as NULL.
    ''' </summary>
    Public Property InterBranchAllowed() As Short
        Get
            Return mvarInterBranchAllowed
        End Get
        Set(ByVal Value As Short)
            mvarInterBranchAllowed = Value
        End Set
    End Property
    Public Property OperatedByBranchCode() As Integer
        Get
            Return mvarOperatedByBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarOperatedByBranchCode = Value
        End Set
    End Property
    Public Property BalanceSheetType() As Integer
        Get
            Return mvarBalanceSheetType
        End Get
        Set(ByVal Value As Integer)
            mvarBalanceSheetType = Value
        End Set
    End Property
    Public Property SubGroupAuto() As Integer
        Get
            Return mvarSubGroupAuto
        End Get
        Set(ByVal Value As Integer)
            mvarSubGroupAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' Saved as NULL when 0, and copied with the account number, nature and contra account into
    ''' every branch copy that gets written.
    ''' </summary>
    Public Property OffsiteBalance() As Integer
        Get
            Return mvarOffsiteBalance
        End Get
        Set(ByVal Value As Integer)
            mvarOffsiteBalance = Value
        End Set
    End Property

    Public Property AllowBudgeting() As Integer
        Get
            Return mvarAllowBudgeting
        End Get
        Set(ByVal Value As Integer)
            mvarAllowBudgeting = Value
        End Set
    End Property

    Public Property STaxApplicable() As Short
        Get
            Return mvarSTaxApplicable
        End Get
        Set(ByVal Value As Short)
            mvarSTaxApplicable = Value
        End Set
    End Property
    Public Property StaxPattern() As Integer
        Get
            Return mvarStaxPattern
        End Get
        Set(ByVal Value As Integer)
            mvarStaxPattern = Value
        End Set
    End Property
    Public Property AllowCharges() As Short
        Get
            Return mvarAllowCharges
        End Get
        Set(ByVal Value As Short)
            mvarAllowCharges = Value
        End Set
    End Property
    Public Property ChargesPLAc() As Double
        Get
            Return mvarChargesPLAc
        End Get
        Set(ByVal Value As Double)
            mvarChargesPLAc = Value
        End Set
    End Property
    Public Property IsMonthlyIncomeGL() As Short
        Get
            Return mvarIsMonthlyIncomeGL
        End Get
        Set(ByVal Value As Short)
            mvarIsMonthlyIncomeGL = Value
        End Set
    End Property

    Public Property IsNonMonetaryAc() As Short
        Get
            Return mvarIsNonMonetaryAc
        End Get
        Set(ByVal Value As Short)
            mvarIsNonMonetaryAc = Value
        End Set
    End Property

    Public Property NameLocal() As String
        Get
            Return mvarNameLocal
        End Get
        Set(ByVal Value As String)
            mvarNameLocal = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved unchanged. It is the only Byte setting RecordChanges compares; IsbudgetLimtApplicable
    ''' is saved but never logged.
    ''' </summary>
    Public Property FxPolicyApplicable() As Byte
        Get
            Return mvarfxpolicyapplicable
        End Get
        Set(ByVal Value As Byte)
            mvarfxpolicyapplicable = Value
        End Set
    End Property

    Public Property IsbudgetLimtApplicable() As Byte
        Get
            Return mvarIsbudgetLimtApplicable
        End Get
        Set(ByVal Value As Byte)
            mvarIsbudgetLimtApplicable = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike ChargesPLAc, a 0 here is saved as 0 and not as NULL. It reads back as 0 either way.
    ''' </summary>
    Public Property BasePLAccount() As Double
        Get
            Return mvarBasePLAccount
        End Get
        Set(ByVal Value As Double)
            mvarBasePLAccount = Value
        End Set
    End Property
    Public Property CheckPassingLimit() As Short
        Get
            Return mvarCheckPassingLimit
        End Get
        Set(ByVal Value As Short)
            mvarCheckPassingLimit = Value
        End Set
    End Property
    Public Property RefNo() As String
        Get
            Return mvarRefNo
        End Get
        Set(ByVal Value As String)
            mvarRefNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the single account record. Rows(0) is the row that FillProperties, FillRs and
    ''' RecordChanges all read or write. It stays empty until GetRecord finds an account.
    ''' </summary>
    Dim rsMain As New DataTable
    ''' <summary>
    ''' Copies Rows(0) into the properties. GetRecord calls it when a row is found, and
    ''' InsertUpdateRecord calls it again after a successful save. An empty table or a missing
    ''' column makes Item throw, and the error is rethrown under this method's name.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' Every value comes from Rows(0), so the table must hold at least one row. NULL
                ' becomes 0, or "" for NameLocal. IIf evaluates both branches, and the Object
                ' result converts implicitly under Option Strict Off.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                contraacno = IIf(IsDBNull(.Rows(0).Item("ContraAcno")), 0, .Rows(0).Item("ContraAcno"))
                PendingClg = IIf(IsDBNull(.Rows(0).Item("PendingClg")), 0, .Rows(0).Item("PendingClg"))
                DraftClg = IIf(IsDBNull(.Rows(0).Item("DraftClg")), 0, .Rows(0).Item("DraftClg"))
                ClearBalance = IIf(IsDBNull(.Rows(0).Item("CLearBalance")), 0, .Rows(0).Item("CLearBalance"))
                AccountNature = IIf(IsDBNull(.Rows(0).Item("AccountNature")), 0, .Rows(0).Item("AccountNature"))
                NilBalInd = IIf(IsDBNull(.Rows(0).Item("NilBalInd")), 0, .Rows(0).Item("NilBalInd"))
                Minbalance = IIf(IsDBNull(.Rows(0).Item("MinBalance")), 0, .Rows(0).Item("MinBalance"))
                MaxBalance = IIf(IsDBNull(.Rows(0).Item("MaxBalance")), 0, .Rows(0).Item("MaxBalance"))
                mvarHasSubsidiary = IIf(IsDBNull(.Rows(0).Item("HasSubsidiary")), 0, .Rows(0).Item("HasSubsidiary"))
                DayEndMinBal = IIf(IsDBNull(.Rows(0).Item("DayEndMinBal")), 0, .Rows(0).Item("DayEndMinBal"))
                DayEndMaxBal = IIf(IsDBNull(.Rows(0).Item("DayEndMaxBal")), 0, .Rows(0).Item("DayEndMaxBal"))
                mvarOperatedByBranchCode = IIf(IsDBNull(.Rows(0).Item("OperatedByBranchCode")), 0, .Rows(0).Item("OperatedByBranchCode"))
                mvarInterBranchAllowed = IIf(IsDBNull(.Rows(0).Item("InterBranchAllowed")), 0, .Rows(0).Item("InterBranchAllowed"))
                BalanceSheetType = IIf(IsDBNull(.Rows(0).Item("BalanceSheetType")), 0, .Rows(0).Item("BalanceSheetType"))
                SubGroupAuto = IIf(IsDBNull(.Rows(0).Item("SubGroupAuto")), 0, .Rows(0).Item("SubGroupAuto"))
                OffsiteBalance = IIf(IsDBNull(.Rows(0).Item("OffsiteBalance")), 0, .Rows(0).Item("OffsiteBalance"))
                AllowBudgeting = IIf(IsDBNull(.Rows(0).Item("AllowBudgeting")), 0, .Rows(0).Item("AllowBudgeting"))
                STaxApplicable = IIf(IsDBNull(.Rows(0).Item("STaxApplicable")), 0, .Rows(0).Item("STaxApplicable"))
                StaxPattern = IIf(IsDBNull(.Rows(0).Item("StaxPattern")), 0, .Rows(0).Item("StaxPattern"))
                AllowCharges = IIf(IsDBNull(.Rows(0).Item("AllowCharges")), 0, .Rows(0).Item("AllowCharges"))
                ChargesPLAc = IIf(IsDBNull(.Rows(0).Item("ChargesPLAc")), 0, .Rows(0).Item("ChargesPLAc"))
                TrnAllow = IIf(IsDBNull(.Rows(0).Item("TrnAllow")), 0, .Rows(0).Item("TrnAllow"))
                BalanceAllow = IIf(IsDBNull(.Rows(0).Item("BalanceAllow")), 0, .Rows(0).Item("BalanceAllow"))
                IsMonthlyIncomeGL = IIf(IsDBNull(.Rows(0).Item("IsMonthlyIncomeGL")), 0, .Rows(0).Item("IsMonthlyIncomeGL"))
                IsNonMonetaryAc = IIf(IsDBNull(.Rows(0).Item("IsNonMonetaryAc")), 0, .Rows(0).Item("IsNonMonetaryAc"))
                NameLocal = IIf(IsDBNull(.Rows(0).Item("NameLocal")), "", .Rows(0).Item("NameLocal"))
                FxPolicyApplicable = IIf(IsDBNull(.Rows(0).Item("FxPolicyApplicable")), 0, .Rows(0).Item("FxPolicyApplicable"))
                BasePLAccount = IIf(IsDBNull(.Rows(0).Item("BasePLAccount")), 0, .Rows(0).Item("BasePLAccount"))
                CheckPassingLimit = IIf(IsDBNull(.Rows(0).Item("CheckPassingLimit")), 0, .Rows(0).Item("CheckPassingLimit"))
                IsbudgetLimtApplicable = IIf(IsDBNull(.Rows(0).Item("IsbudgetLimtApplicable")), 0, .Rows(0).Item("IsbudgetLimtApplicable"))
                ' A NULL RefNo loads as the string "0", since the numeric 0 converts implicitly
                ' under Option Strict Off. FillRs then writes that "0" back on the next save.
                RefNo = IIf(IsDBNull(.Rows(0).Item("RefNo")), 0, .Rows(0).Item("RefNo"))
            End With
        Catch ex As Exception
            ' Every method in this class rethrows whatever LANVOVEXError builds from the
            ' exception, the method name and g_modName. No failure is swallowed, and a caller sees
            ' an exception rather than a False result.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into Rows(0) just before the table is saved. It never adds a row, so
    ''' InsertUpdateRecord must already have added one for Insert or kept the loaded one for Update.
    ''' It writes every column that FillProperties reads.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' The key columns BranchCode and Acno are written as they stand. An Acno of 0
                ' stays 0 and is not turned into NULL.
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("Acno") = AcNo
                ' Zero is written as NULL here and in the IIf lines below. FillProperties maps
                ' NULL back to 0, so to this class 0 and NULL are the same value. Example:
                ' MinBalance 0 is stored as NULL and reads back as 0.
                .Rows(0).Item("ContraAcno") = IIf(contraacno = 0, DBNull.Value, contraacno)
                .Rows(0).Item("PendingClg") = PendingClg
                .Rows(0).Item("DraftClg") = IIf(DraftClg = 0, DBNull.Value, DraftClg)
                .Rows(0).Item("CLearBalance") = ClearBalance
                .Rows(0).Item("AccountNature") = AccountNature
                .Rows(0).Item("NilBalInd") = NilBalInd
                .Rows(0).Item("MinBalance") = IIf(Minbalance = 0, DBNull.Value, Minbalance)
                .Rows(0).Item("MaxBalance") = IIf(MaxBalance = 0, DBNull.Value, MaxBalance)
                .Rows(0).Item("HasSubsidiary") = mvarHasSubsidiary
                .Rows(0).Item("DayEndMinBal") = IIf(DayEndMinBal = 0, DBNull.Value, DayEndMinBal)
                .Rows(0).Item("DayEndMaxBal") = IIf(DayEndMaxBal = 0, DBNull.Value, DayEndMaxBal)
                .Rows(0).Item("OperatedByBranchCode") = IIf(mvarOperatedByBranchCode = 0, DBNull.Value, mvarOperatedByBranchCode)
                .Rows(0).Item("InterBranchAllowed") = mvarInterBranchAllowed
                .Rows(0).Item("BalanceSheetType") = IIf(BalanceSheetType = 0, DBNull.Value, BalanceSheetType)
                .Rows(0).Item("SubGroupAuto") = IIf(SubGroupAuto = 0, DBNull.Value, SubGroupAuto)
                .Rows(0).Item("OffsiteBalance") = IIf(OffsiteBalance = 0, DBNull.Value, OffsiteBalance)
                .Rows(0).Item("AllowBudgeting") = IIf(AllowBudgeting = 0, DBNull.Value, AllowBudgeting)
                .Rows(0).Item("STaxApplicable") = IIf(STaxApplicable = 0, DBNull.Value, STaxApplicable)
                .Rows(0).Item("StaxPattern") = IIf(StaxPattern = 0, DBNull.Value, StaxPattern)
                .Rows(0).Item("AllowCharges") = IIf(AllowCharges = 0, DBNull.Value, AllowCharges)
                .Rows(0).Item("ChargesPLAc") = IIf(ChargesPLAc = 0, DBNull.Value, ChargesPLAc)
                .Rows(0).Item("TrnAllow") = IIf(TrnAllow = 0, DBNull.Value, TrnAllow)
                .Rows(0).Item("BalanceAllow") = IIf(BalanceAllow = 0, DBNull.Value, BalanceAllow)
                .Rows(0).Item("IsMonthlyIncomeGL") = IIf(IsMonthlyIncomeGL = 0, DBNull.Value, IsMonthlyIncomeGL)
                .Rows(0).Item("IsNonMonetaryAc") = IIf(IsNonMonetaryAc = 0, DBNull.Value, IsNonMonetaryAc)
                ' An empty or Nothing NameLocal is stored as NULL, because VB's = treats a Nothing
                ' string as equal to "".
                .Rows(0).Item("NameLocal") = IIf(NameLocal = "", DBNull.Value, NameLocal)

                ' From here on values are stored as they stand, so 0 stays 0. The same holds for
                ' PendingClg, CLearBalance, AccountNature, NilBalInd, HasSubsidiary and
                ' InterBranchAllowed above.
                .Rows(0).Item("FxPolicyApplicable") = FxPolicyApplicable
                .Rows(0).Item("BasePLAccount") = BasePLAccount
                .Rows(0).Item("CheckPassingLimit") = CheckPassingLimit
                .Rows(0).Item("IsbudgetLimtApplicable") = IsbudgetLimtApplicable
                .Rows(0).Item("RefNo") = RefNo
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the account through dGLPL and returns True only when a row came back. Otherwise the
    ''' return value keeps its default of False, and the properties from any earlier load stay as
    ''' they were.
    ''' </summary>
    Public Function GetRecord(ByRef AccountID As Double, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim cGLPL As dGLPL
        Try
            cGLPL = New dGLPL
            ' The returned table replaces rsMain outright, even when it is empty. Any row loaded
            ' earlier and its unsaved edits are dropped, so a later Update needs a GetRecord that
            ' found the account.
            rsMain = cGLPL.GetRecord(AccountID, "", Nothing)

            ' Only the row count is tested. If several rows come back, Rows(0) is the one loaded
            ' and saved.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()

                ' The shadow totals are filled only for a found account. Their properties are
                ' read-only, so within this class only this call and the reset below can change
                ' them.
                cGLPL.GetShadowBalances(mvarAcNo, mvarShadowCr, mvarShadowDr)

                ' Assigning the function name sets the return value without leaving the method, so
                ' the shadow totals are already filled and the Finally block still runs.
                GetRecord = True
            Else
                mvarShadowCr = 0
                mvarShadowDr = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            cGLPL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Saves the properties as one row through dGLPL and returns that save's result. When
    ''' IsNewGLPLEntry_UPdate is set, it returns the branch copy result instead. UpdateMode is
    ''' passed by reference but is only read here. The flag controls both the history entries and
    ''' the branch copies, so setting it for an Insert still creates branch copies.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim cGLPL As dGLPL
        Dim bRet As Boolean
        Try
            cGLPL = New dGLPL
            ' rsMain is Nothing only after Dispose. For Insert, the table is reloaded through
            ' GetRecord(0) so that it has the columns FillRs writes. The new row is Rows(0) only
            ' when that lookup returned no row.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Properties already set for the new account survive this call only because
                ' GetRecord runs FillProperties on a found row alone. With no account 0, only
                ' rsMain and the shadow totals change, and ShadowCr and ShadowDr read 0 until the
                ' next successful GetRecord.
                GetRecord(0, Nothing)
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' NewRow gives a row with the table's columns. Any column FillRs does not name
                ' keeps the table's default.
                rsMain.Rows.Add(rsMain.NewRow)
            Else
                ' For an update, rsMain must still hold the row that GetRecord loaded for this
                ' same account, because RecordChanges and FillRs both work on Rows(0). If the
                ' table is empty, Rows(0) throws.
                If IsNewGLPLEntry_UPdate = True Then
                    ' An Insert never reaches this call, so a new account gets no history entries
                    ' even with the flag set. The entries are added before dGLPL saves the row, so
                    ' they do not depend on that save's outcome.
                    RecordChanges()
                End If
            End If

            ' FillRs must run after RecordChanges. RecordChanges compares the values still stored
            ' in Rows(0) with the new property values, and once FillRs has written the row the two
            ' are equal, so no change would be logged.
            FillRs()
            ' dGLPL receives the whole table. A False result skips the reload and the branch
            ' copies and becomes this method's result.
            bRet = cGLPL.InsertUpdateRecord(rsMain)
            If bRet Then
                ' After a successful save the properties are reloaded from the row so that they
                ' show what was stored. For example, a column written as NULL reads back as 0.
                FillProperties()
                If IsNewGLPLEntry_UPdate = True Then
                    ' Branch copies run only when the main save succeeded and the flag is set.
                    ' Their result becomes the result of this method, so a branch failure returns
                    ' False even though the main record is already saved.
                    bRet = AddUpdateBranchGLPLEntries(UpdateMode)
                End If
            End If
            InsertUpdateRecord = bRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            cGLPL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares the values still in Rows(0) with the current properties and adds one history entry
    ''' for each field that differs. All entries share one serial number, the bank working date, the
    ''' operator and NodeId. It does not write to rsMain, and an empty table makes the first Rows(0)
    ''' throw.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim bRet As Boolean
            ' The working date is fetched once per save and stamped on every entry, so all entries
            ' of one save carry the same date.
            Dim WorkingDate As Object = New DataCommon().getBankWorkingDate()
            ' One serial number is taken per save and shared by every field entry written in it.
            ' It is drawn before any comparison, so a save with no changed field still uses up a
            ' number.
            Dim HistSrlNo As Integer = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            ' Old values are read with NULL as 0 (or "" for NameLocal), the same mapping
            ' FillProperties uses, so a change between NULL and 0 is never logged. Only the fields
            ' compared below are tracked. PendingClg, DraftClg, ClearBalance,
            ' IsbudgetLimtApplicable and RefNo never produce an entry. A newly tracked setting
            ' needs both an old-value read here and its own comparison block.
            With rsMain
                ' Each H_ local has the type of its matching property, so every <> below compares
                ' like types. For example, an old MinBalance of 500 against a new 500.00 is equal,
                ' because Decimal comparison ignores trailing zeros.
                Dim H_contraacno As Double = IIf(IsDBNull(.Rows(0).Item("ContraAcno")), 0, .Rows(0).Item("ContraAcno"))
                Dim H_AccountNature As Short = IIf(IsDBNull(.Rows(0).Item("AccountNature")), 0, .Rows(0).Item("AccountNature"))
                Dim H_NilBalInd As Short = IIf(IsDBNull(.Rows(0).Item("NilBalInd")), 0, .Rows(0).Item("NilBalInd"))
                Dim H_Minbalance As Decimal = IIf(IsDBNull(.Rows(0).Item("MinBalance")), 0, .Rows(0).Item("MinBalance"))
                Dim H_MaxBalance As Decimal = IIf(IsDBNull(.Rows(0).Item("MaxBalance")), 0, .Rows(0).Item("MaxBalance"))
                Dim H_HasSubsidiary As Short = IIf(IsDBNull(.Rows(0).Item("HasSubsidiary")), 0, .Rows(0).Item("HasSubsidiary"))
                Dim H_DayEndMinBal As Decimal = IIf(IsDBNull(.Rows(0).Item("DayEndMinBal")), 0, .Rows(0).Item("DayEndMinBal"))
                Dim H_DayEndMaxBal As Decimal = IIf(IsDBNull(.Rows(0).Item("DayEndMaxBal")), 0, .Rows(0).Item("DayEndMaxBal"))
                Dim H_OperatedByBranchCode As Integer = IIf(IsDBNull(.Rows(0).Item("OperatedByBranchCode")), 0, .Rows(0).Item("OperatedByBranchCode"))
                Dim H_InterBranchAllowed As Short = IIf(IsDBNull(.Rows(0).Item("InterBranchAllowed")), 0, .Rows(0).Item("InterBranchAllowed"))
                Dim H_BalanceSheetType As Integer = IIf(IsDBNull(.Rows(0).Item("BalanceSheetType")), 0, .Rows(0).Item("BalanceSheetType"))
                Dim H_SubGroupAuto As Integer = IIf(IsDBNull(.Rows(0).Item("SubGroupAuto")), 0, .Rows(0).Item("SubGroupAuto"))
                Dim H_OffsiteBalance As Integer = IIf(IsDBNull(.Rows(0).Item("OffsiteBalance")), 0, .Rows(0).Item("OffsiteBalance"))
                Dim H_AllowBudgeting As Integer = IIf(IsDBNull(.Rows(0).Item("AllowBudgeting")), 0, .Rows(0).Item("AllowBudgeting"))
                Dim H_STaxApplicable As Short = IIf(IsDBNull(.Rows(0).Item("STaxApplicable")), 0, .Rows(0).Item("STaxApplicable"))
                Dim H_StaxPattern As Integer = IIf(IsDBNull(.Rows(0).Item("StaxPattern")), 0, .Rows(0).Item("StaxPattern"))
                Dim H_AllowCharges As Short = IIf(IsDBNull(.Rows(0).Item("AllowCharges")), 0, .Rows(0).Item("AllowCharges"))
                Dim H_ChargesPLAc As Double = IIf(IsDBNull(.Rows(0).Item("ChargesPLAc")), 0, .Rows(0).Item("ChargesPLAc"))
                Dim H_TrnAllow As Integer = IIf(IsDBNull(.Rows(0).Item("TrnAllow")), 0, .Rows(0).Item("TrnAllow"))
                Dim H_IsMonthlyIncomeGL As Short = IIf(IsDBNull(.Rows(0).Item("IsMonthlyIncomeGL")), 0, .Rows(0).Item("IsMonthlyIncomeGL"))
                Dim H_FxPolicyApplicable As Byte = IIf(IsDBNull(.Rows(0).Item("FxPolicyApplicable")), 0, .Rows(0).Item("FxPolicyApplicable"))
                Dim H_IsNonMonetaryAc As Short = IIf(IsDBNull(.Rows(0).Item("IsNonMonetaryAc")), 0, .Rows(0).Item("IsNonMonetaryAc"))
                Dim H_Namelocal As String = IIf(IsDBNull(.Rows(0).Item("NameLocal")), "", .Rows(0).Item("NameLocal"))
                Dim H_BasePlACcount As Double = IIf(IsDBNull(.Rows(0).Item("BasePLAccount")), 0, .Rows(0).Item("BasePLAccount"))
                Dim H_Balanceallow As Integer = IIf(IsDBNull(.Rows(0).Item("BalanceAllow")), 0, .Rows(0).Item("BalanceAllow"))
                Dim H_checkPassingLimit As Short = IIf(IsDBNull(.Rows(0).Item("CheckPassingLimit")), 0, .Rows(0).Item("CheckPassingLimit"))

                ' Each differing field adds one entry holding the old and new value, both raw and
                ' labelled, keyed by account and branch. Example: MinBalance changed from 500 to
                ' 1000 logs "Old MinBalance: 500" and "New MinBalance: 1000".
                Dim bChangeHistory As New bChangeHistory
                ' Only the field name and the old and new values differ between these calls. The
                ' account number and the operator are each passed twice, in the positions
                ' AddChanges takes them, and BranchCode is the branch of the entry.
                If H_contraacno <> contraacno Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "ContraAcno", H_contraacno, "Old ContraAcno: " & H_contraacno, contraacno, "New ContraAcno: " & contraacno, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_AccountNature <> AccountNature Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "AccountNature", H_AccountNature, "Old AccountNature: " & H_AccountNature, AccountNature, "New AccountNature: " & AccountNature, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_NilBalInd <> NilBalInd Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "NilBalInd", H_NilBalInd, "Old NilBalInd: " & H_NilBalInd, NilBalInd, "New NilBalInd: " & NilBalInd, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                ' A MinBalance stored as NULL reads here as 0. Setting it to 0 logs nothing, while
                ' setting it to 250 logs old 0 and new 250.
                If H_Minbalance <> Minbalance Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "MinBalance", H_Minbalance, "Old MinBalance: " & H_Minbalance, Minbalance, "New MinBalance: " & Minbalance, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_MaxBalance <> MaxBalance Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "MaxBalance", H_MaxBalance, "Old MaxBalance: " & H_MaxBalance, MaxBalance, "New MaxBalance: " & MaxBalance, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_HasSubsidiary <> HasSubsidiary Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "HasSubsidiary", H_HasSubsidiary, "Old HasSubsidiary: " & H_HasSubsidiary, HasSubsidiary, "New HasSubsidiary: " & HasSubsidiary, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_DayEndMinBal <> DayEndMinBal Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "DayEndMinBal", H_DayEndMinBal, "Old DayEndMinBal: " & H_DayEndMinBal, DayEndMinBal, "New DayEndMinBal: " & DayEndMinBal, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_DayEndMaxBal <> DayEndMaxBal Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "DayEndMaxBal", H_DayEndMaxBal, "Old DayEndMaxBal: " & H_DayEndMaxBal, DayEndMaxBal, "New DayEndMaxBal: " & DayEndMaxBal, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                ' OperatedByBranchCode 0 is saved as NULL and read back as 0, so clearing it from
                ' 12 logs old 12 and new 0, and a later save logs nothing.
                If H_OperatedByBranchCode <> OperatedByBranchCode Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "OperatedByBranchCode", H_OperatedByBranchCode, "Old OperatedByBranchCode: " & H_OperatedByBranchCode, OperatedByBranchCode, "New OperatedByBranchCode: " & OperatedByBranchCode, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_InterBranchAllowed <> InterBranchAllowed Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "InterBranchAllowed", H_InterBranchAllowed, "Old InterBranchAllowed: " & H_InterBranchAllowed, InterBranchAllowed, "New InterBranchAllowed: " & InterBranchAllowed, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_BalanceSheetType <> BalanceSheetType Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "BalanceSheetType", H_BalanceSheetType, "Old BalanceSheetType: " & H_BalanceSheetType, BalanceSheetType, "New BalanceSheetType: " & BalanceSheetType, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_SubGroupAuto <> SubGroupAuto Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "SubGroupAuto", H_SubGroupAuto, "Old SubGroupAuto: " & H_SubGroupAuto, SubGroupAuto, "New SubGroupAuto: " & SubGroupAuto, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_OffsiteBalance <> OffsiteBalance Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "OffsiteBalance", H_OffsiteBalance, "Old OffsiteBalance: " & H_OffsiteBalance, OffsiteBalance, "New OffsiteBalance: " & OffsiteBalance, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_AllowBudgeting <> AllowBudgeting Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "AllowBudgeting", H_AllowBudgeting, "Old AllowBudgeting: " & H_AllowBudgeting, AllowBudgeting, "New AllowBudgeting: " & AllowBudgeting, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_STaxApplicable <> STaxApplicable Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "STaxApplicable", H_STaxApplicable, "Old STaxApplicable: " & H_STaxApplicable, STaxApplicable, "New STaxApplicable: " & STaxApplicable, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_StaxPattern <> StaxPattern Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "StaxPattern", H_StaxPattern, "Old StaxPattern: " & H_StaxPattern, StaxPattern, "New StaxPattern: " & StaxPattern, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_AllowCharges <> AllowCharges Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "AllowCharges", H_AllowCharges, "Old AllowCharges: " & H_AllowCharges, AllowCharges, "New AllowCharges: " & AllowCharges, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                ' The labelled text is built with &, so the Double account numbers appear in their
                ' default string form; for example, 1001 becomes "1001".
                If H_ChargesPLAc <> ChargesPLAc Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "ChargesPLAc", H_ChargesPLAc, "Old ChargesPLAc: " & H_ChargesPLAc, ChargesPLAc, "New ChargesPLAc: " & ChargesPLAc, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_TrnAllow <> TrnAllow Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "TrnAllow", H_TrnAllow, "Old TrnAllow: " & H_TrnAllow, TrnAllow, "New TrnAllow: " & TrnAllow, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_IsMonthlyIncomeGL <> IsMonthlyIncomeGL Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "IsMonthlyIncomeGL", H_IsMonthlyIncomeGL, "Old IsMonthlyIncomeGL: " & H_IsMonthlyIncomeGL, IsMonthlyIncomeGL, "New IsMonthlyIncomeGL: " & IsMonthlyIncomeGL, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If


                ' Both Byte values widen for the comparison, so only a real change in the stored
                ' number logs an entry.
                If H_FxPolicyApplicable <> FxPolicyApplicable Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "FxPolicyApplicable", H_FxPolicyApplicable, "Old FxPolicyApplicable: " & H_FxPolicyApplicable, FxPolicyApplicable, "New FxPolicyApplicable: " & FxPolicyApplicable, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If


                If H_IsNonMonetaryAc <> IsNonMonetaryAc Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "IsNonMonetaryAc", H_IsNonMonetaryAc, "Old IsNonMonetaryAc: " & H_IsNonMonetaryAc, IsNonMonetaryAc, "New IsNonMonetaryAc: " & IsNonMonetaryAc, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If
                ' In a VB string comparison a Nothing NameLocal equals "", so clearing a name that
                ' was NULL logs nothing.
                If H_Namelocal <> NameLocal Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "NameLocal", H_Namelocal, "Old NameLocal: " & H_Namelocal, NameLocal, "New NameLocal: " & NameLocal, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                ' BasePLAccount is saved as it stands, yet an old NULL still reads as 0 here, so a
                ' NULL column and a new 0 compare equal.
                If H_BasePlACcount <> BasePLAccount Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "BasePLAccount", H_BasePlACcount, "Old BasePLAccount: " & H_BasePlACcount, BasePLAccount, "New BasePLAccount: " & BasePLAccount, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                If H_Balanceallow <> BalanceAllow Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "BalanceAllow", H_Balanceallow, "Old BalanceAllow: " & H_Balanceallow, BalanceAllow, "New BalanceAllow: " & BalanceAllow, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If

                ' CheckPassingLimit is the last field compared. A setting added later needs its
                ' block here as well as lines in FillProperties and FillRs, or its edits would not
                ' be loaded, saved or logged together.
                If H_checkPassingLimit <> CheckPassingLimit Then
                    bRet = True
                    bChangeHistory.AddChanges(9999, HistSrlNo, "GLPL", "CheckPassingLimit", H_checkPassingLimit, "Old CheckPassingLimit: " & H_checkPassingLimit, CheckPassingLimit, "New CheckPassingLimit: " & CheckPassingLimit, mvarAcNo, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, mvarAcNo, mvarBranchCode, 0, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the nature filter to dGLPL and returns its table unchanged. Nothing in this object is
    ''' read or changed, so it works with no account loaded.
    ''' </summary>
    Public Function GetList(ByRef glAcNature As EnumClass.GLPLAccountNatureEnum) As DataTable
        Dim cGLPL As dGLPL
        Try
            cGLPL = New dGLPL
            GetList = cGLPL.GetList(glAcNature)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            cGLPL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Same pass-through pattern as GetList, without a filter. The returned table comes straight
    ''' from dGLPL.
    ''' </summary>
    Public Function GetAccountNatureList() As DataTable
        Dim cGLPL As dGLPL
        Try
            cGLPL = New dGLPL
            GetAccountNatureList = cGLPL.GetAccountNatureList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            cGLPL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Called only from InsertUpdateRecord, after the main row is saved. It walks the branch codes
    ''' from bBranchMaster and writes this account into each branch copy through one reused
    ''' bBranchGLPL, passing UpdateMode through unchanged so each branch write mirrors the main one.
    ''' </summary>
    Private Function AddUpdateBranchGLPLEntries(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim bm As bBranchMaster, bg As bBranchGLPL
        Dim bRet As Boolean, bGLPLExists As Boolean
        Dim i As Short
        Try
            Dim BranchList As String
            bm = New bBranchMaster
            ' Branch codes are collected into one "|" separated list. An empty list returns True
            ' without copying anything.
            BranchList = GetStrings(bm.GetList(EnumClass.myListOptions.Code_Only, "", 0), "^", "|")
            AddUpdateBranchGLPLEntries = True
            If BranchList = "" Then Exit Function

            Dim b As Object
            ' Split yields a String array held in an Object, so b(i) is late bound under Option
            ' Strict Off.
            b = Split(BranchList, "|")

            ' One bBranchGLPL serves every branch. Each pass sets the keys and the four copied
            ' values again before saving, and on Update its GetRecord first loads that branch's
            ' row so the other settings are kept.
            bg = New bBranchGLPL
            ' GetStrings leaves no trailing "|", so every piece is a branch code: "1|2" visits 1 and 2.
            For i = 0 To UBound(b)
                ' Branch 9999 never gets a copy. Val turns a non-numeric piece into 0.
                If Val(b(i)) <> 9999 Then
                    With bg
                        If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                            ' Looks up this branch's copy by branch code and AcNo. Val turns a
                            ' piece such as "12" into 12.
                            bGLPLExists = .GetRecord(Val(b(i)), AcNo)
                            ' On update, a branch with no existing copy is skipped, not created.
                            ' Only Insert creates branch copies.
                            If Not bGLPLExists Then Continue For
                        End If
                        ' Only the account number, nature, contra account and offsite balance
                        ' setting are carried to the branch. Other branch settings stay as the
                        ' branch record holds them.
                        .Acno = AcNo
                        .BranchCode = Val(b(i))
                        .AccountNature = AccountNature
                        .ContraAcNo = contraacno
                        .OffsiteBalance = OffsiteBalance

                        ' Each branch result overwrites bRet, so the value returned reflects the
                        ' last branch written rather than all of them.
                        bRet = .InsertUpdateRecord(UpdateMode)
                    End With
                End If
            Next
            ' The result is that of the last branch written. If every branch is skipped it is
            ' False, while an empty branch list gives True.
            AddUpdateBranchGLPLEntries = bRet

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddUpdateBranchGLPLEntries", g_modName)
        Finally
            bm = Nothing
            bg = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Forwards the branch and currency to dGLPL and returns its table. The dGLPL instance is
    ''' created inside Try and is simply left to go out of scope.
    ''' </summary>
    Public Function GetListForCashInTransit(ByVal pForBranchCode As Long, ByVal pCurrencyCode As String) As DataTable
        Try
            Dim cGLPL As New dGLPL
            GetListForCashInTransit = cGLPL.GetListForCashInTransit(pForBranchCode, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCashInTransit", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through as GetListForCashInTransit, filtered by branch only.
    ''' </summary>
    Public Function GetListForCashInTransitForCancel(ByVal pForBranchCode As Long) As DataTable
        Try
            Dim cGLPL As New dGLPL
            GetListForCashInTransitForCancel = cGLPL.GetListForCashInTransitForCancel(pForBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCashInTransit", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the branch, account range, date range and flags to dGLPL unchanged. The dates are
    ''' typed Object, so whatever the caller passes reaches dGLPL as it is.
    ''' </summary>
    Public Function GetStatementLedgerPrinting(ByVal pBranchCode As Integer, ByVal pWorkingDate As Object, ByVal pFromAc As Double, ByVal pToAc As Double, _
                                               ByVal pFromDate As Object, ByVal pToDate As Object, _
                                               ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean, ByVal pTerminalID As Integer, ByVal pUserID As Integer) As DataTable
        Dim cGLPL As dGLPL
        ' This local rsMain hides the field, so printing a statement leaves the loaded account
        ' record untouched.
        Dim rsMain As New DataTable
        Try
            cGLPL = New dGLPL
            rsMain = cGLPL.GetStatementLedgerPrinting(pBranchCode, pWorkingDate, pFromAc, pToAc, pFromDate, pToDate, pCloseInd, pOnlyNillTrnAc, pTerminalID, pUserID)
            ' Returns Nothing rather than an empty table when there are no rows, so callers must
            ' test for Nothing.
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                GetStatementLedgerPrinting = Nothing
                Exit Function
            Else
                GetStatementLedgerPrinting = rsMain
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListForMultipleAc", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns dGLPL's name for the account number unchanged. Nothing is loaded into rsMain and no
    ''' property changes.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal pAccountNumber As Double) As String
        Dim cGLPL As New dGLPL
        Try
            Dim bRet As String
            bRet = cGLPL.GetOnlyAccName(pAccountNumber)
            GetOnlyAccName = bRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", g_modName)
        Finally
            cGLPL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Public entry of the dispose pattern. SuppressFinalize tells the runtime not to run a
    ''' finalizer for this object once it is disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeat calls do nothing. After disposal rsMain is Nothing, which makes
        ' InsertUpdateRecord reload through GetRecord(0).
        If Not disposed Then
            disposed = True
            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            ' With rsMain Nothing, FillProperties, FillRs and RecordChanges fail until GetRecord
            ' assigns a new table. InsertUpdateRecord does that itself through GetRecord(0).
            rsMain = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The BranchCode parameter hides the BranchCode property inside this method, so the value
    ''' passed in, not the loaded account's branch, goes to dGLPL. Its Boolean result is returned as
    ''' it comes.
    ''' </summary>
    Public Function CheckRecord(ByRef VaultBaseType As Double, ByVal VaultType As Double, ByVal CurrencyCode As String, ByVal BranchCode As Double, Optional ByVal Code As Integer = 0) As Boolean
        Dim cVBM As dGLPL
        Try
            cVBM = New dGLPL
            CheckRecord = cVBM.CheckRecord(VaultBaseType, VaultType, CurrencyCode, BranchCode, Code)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRecord", g_modName)
        Finally
            cVBM = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The three group codes and the Boolean policy flag go to dGLPL unchanged. The loaded account
    ''' plays no part in the result.
    ''' </summary>
    Public Function GetGLPLRevaluationMappingData(ByVal pBSType As Integer, ByVal pBSGroup As Integer, ByVal pBSSubGroup As Integer, ByVal pFxPolicy As Boolean) As DataTable
        Dim cGLPL As dGLPL
        Try
            cGLPL = New dGLPL
            GetGLPLRevaluationMappingData = cGLPL.GetGLPLRevaluationMappingData(pBSType, pBSGroup, pBSSubGroup, pFxPolicy)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLPLRevaluationMappingData", g_modName)
        Finally
            cGLPL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' pAllow and pNotAllow are passed to dGLPL as they are. This class neither parses nor checks
    ''' them and returns dGLPL's Boolean.
    ''' </summary>
    Public Function SetGLPLRevaluation(ByVal pAllow As String, ByVal pNotAllow As String, ByVal pFxPolicy As Boolean) As Boolean
        Dim cGLPL As dGLPL
        Try
            cGLPL = New dGLPL
            SetGLPLRevaluation = cGLPL.SetGLPLRevaluation(pAllow, pNotAllow, pFxPolicy)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetGLPLRevaluation", g_modName)
        Finally
            cGLPL = Nothing
        End Try
    End Function

End Class
