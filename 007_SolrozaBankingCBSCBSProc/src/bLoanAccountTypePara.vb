' Loads, edits and saves one loan account type parameter row, keyed by account type and currency
' code. It covers bad-debt provision settings, purpose and sector codes, and installment,
' loan-period and moratorium settings. GetRecord asks dLoanAccountTypePara for the row, keeps the
' returned DataTable in rsMain and copies the first row into private fields through
' FillProperties. Callers then set properties and call InsertUpdateRecord. For an update, that
' method first lets RecordChanges compare the still-untouched row with the new property values and
' log each difference through bChangeHistory. It then copies the properties back with FillRs and
' hands rsMain to the data layer. rsMain is the state shared by all these steps, so an update must
' follow a successful GetRecord on the same instance.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
''' <summary>
''' One instance holds one loaded row at a time in rsMain. Dispose clears and releases that table,
''' after which the instance starts again from an empty state.
''' </summary>
Public Class bLoanAccountTypePara
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Holds the AcType column value exposed by AcTypeCode. The same value is passed as the record
    ''' key and reference arguments of every change-history entry this class writes.
    ''' </summary>
    Private mvarActypeAlphaCode As Long
    ''' <summary>
    ''' An empty string is written to the row as DBNull by FillRs, and DBNull is read back as an
    ''' empty string by FillProperties, so the two states round-trip as one. The value is also used
    ''' to look up the numeric currency code logged with history entries.
    ''' </summary>
    Private mvarCurrencyCode As String
    Private mvarBaddebtsParaReg As Integer
    ''' <summary>
    ''' Written to the Opr column and passed as both operator arguments of each change-history
    ''' entry.
    ''' </summary>
    Private mvarOptr As Integer
    Private mvarBaddebtsPer As Double
    Private mvarBaddebtsProvisionPL As Long
    Private mvarBaddebtsProvisionGL As Long
    Private mvarPrivisionDate As Date
    Private mvarPrivisionFreq As Long
    Private mvarNextProvisionDate As Date
    Private mvarLastProvisionAmount As Double
    Private mvarBadDebtsParaRequired As Integer
    Private mvarIsOnlyforMarried As Short
    Private mvarLimitforJointMember As Decimal
    ''' <summary>
    ''' Stored as Short although the IsGoldMaxplus property is Decimal. Under Option Strict Off, a
    ''' value set through the property is converted to Short, with any fraction rounded, before it
    ''' is kept.
    ''' </summary>
    Private mvarIsGoldMaxplus As Short

    Private mvarDrIntApplyPeriod As Integer
    Private mvarPurpose As Short
    Private mvarSubPurpose As Short
    Private mvarSSI As Short
    Private mvarPrioritySector As Short
    Private mvarSubPrioritySector As Short
    Private mvarRefinance As Short
    Private mvarGovtGuarantee As Short
    ''' <summary>
    ''' Backs the Short property RestrictUnAuthoCrEntry, so only values from 0 to 255 can be stored;
    ''' anything else throws OverflowException in the setter.
    ''' </summary>
    Private mvarRestrictUnAuthoCrEntry As Byte
    Private mvarAllowChanges As Short
    Private mvarInstallmentType As Short
    Private mvarInstFrequency As Short
    Private mvarLoanType As Short

    Private mvarPeriodOfLoanYear As Short
    Private mvarPeriodOfLoanMonth As Short
    Private mvarMorotoriumPeriodYear As Short
    Private mvarMorotoriumPeriodMonth As Short

    ''' <summary>
    ''' Module name handed to LANVOVEXError so that wrapped exceptions identify this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLoanAccountTypePara"

    ''' <summary>
    ''' Lets the Dispose logic run only once per instance.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Public so a caller can read, after an update, the batch number that groups the
    ''' change-history entries RecordChanges wrote. Each RecordChanges call draws a new one and
    ''' overwrites this value.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges whenever a compared field differs. Nothing in this class resets
    ''' it, so it stays True for later calls on the same instance.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Supplied by the caller and passed unchanged into every change-history entry, on insert as
    ''' well as on update.
    ''' </summary>
    Public CorrectedNode As Integer



    ''' <summary>
    ''' Starts as an empty table with no columns. GetRecord replaces it with the data layer's
    ''' result, and FillProperties, FillRs, RecordChanges and the save all work on its first row.
    ''' </summary>
    Private rsMain As DataTable = New DataTable()
    Private mvarIsReceivablePartyDebit As Byte

    ''' <summary>
    ''' Set by InsertUpdateRecord to the row being saved. FillProperties and FillRs declare their
    ''' own local dr, which hides this field, and always use rsMain.Rows(0).
    ''' </summary>
    Private dr As DataRow

    Public Property AcTypeCode() As Long
        Get
            AcTypeCode = mvarActypeAlphaCode
        End Get
        Set(ByVal vdata As Long)
            mvarActypeAlphaCode = vdata
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal vdata As String)
            mvarCurrencyCode = vdata
        End Set
    End Property
    Public Property BadDebtsPerReg() As Integer
        Get
            BadDebtsPerReg = mvarBaddebtsParaReg
        End Get
        Set(ByVal Value As Integer)
            mvarBaddebtsParaReg = Value
        End Set
    End Property

    Public Property OperatorCode() As Integer
        Get
            OperatorCode = mvarOptr
        End Get
        Set(ByVal Value As Integer)
            mvarOptr = Value
        End Set
    End Property

    Public Property BadDebtsPercentage() As Double
        Get
            BadDebtsPercentage = mvarBaddebtsPer
        End Get
        Set(ByVal Value As Double)
            mvarBaddebtsPer = Value
        End Set
    End Property

    Public Property BadDebtsProvisionPL() As Long
        Get
            BadDebtsProvisionPL = mvarBaddebtsProvisionPL
        End Get
        Set(ByVal Value As Long)
            mvarBaddebtsProvisionPL = Value
        End Set
    End Property

    Public Property BadDebtsProvisionGL() As Long
        Get
            BadDebtsProvisionGL = mvarBaddebtsProvisionGL
        End Get
        Set(ByVal Value As Long)
            mvarBaddebtsProvisionGL = Value
        End Set
    End Property

    Public Property ProvisionDate() As Date
        Get
            ProvisionDate = mvarPrivisionDate
        End Get
        Set(ByVal Value As Date)
            mvarPrivisionDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes an Integer over a Long field, so the stored value is narrowed on each read and must
    ''' fit Integer range.
    ''' </summary>
    Public Property ProvisionFrequency() As Integer
        Get
            ProvisionFrequency = mvarPrivisionFreq
        End Get
        Set(ByVal Value As Integer)
            mvarPrivisionFreq = Value
        End Set
    End Property

    Public Property NextProvisionDate() As Date
        Get
            NextProvisionDate = mvarNextProvisionDate
        End Get
        Set(ByVal Value As Date)
            mvarNextProvisionDate = Value
        End Set
    End Property

    Public Property LastProvisionAmount() As Double
        Get
            LastProvisionAmount = mvarLastProvisionAmount
        End Get
        Set(ByVal Value As Double)
            mvarLastProvisionAmount = Value
        End Set
    End Property

    Public Property BadDebtsParaRequired() As Integer
        Get
            BadDebtsParaRequired = mvarBadDebtsParaRequired
        End Get
        Set(ByVal Value As Integer)
            mvarBadDebtsParaRequired = Value
        End Set
    End Property

    Public Property IsOnlyforMarried() As Short
        Get
            IsOnlyforMarried = mvarIsOnlyforMarried
        End Get
        Set(ByVal Value As Short)
            mvarIsOnlyforMarried = Value
        End Set
    End Property

    Public Property LimitforJointMember() As Decimal
        Get
            LimitforJointMember = mvarLimitforJointMember
        End Get
        Set(ByVal Value As Decimal)
            mvarLimitforJointMember = Value
        End Set
    End Property

    ''' <summary>
    ''' Decimal on the outside and Short underneath, so reading returns the rounded whole number
    ''' that was stored. For example, setting 1.6 gives 2 on the next read.
    ''' </summary>
    Public Property IsGoldMaxplus() As Decimal
        Get
            IsGoldMaxplus = mvarIsGoldMaxplus
        End Get
        Set(ByVal Value As Decimal)
            mvarIsGoldMaxplus = Value
        End Set
    End Property
    Public Property IsReceivablePartyDebit() As Byte
        Get
            IsReceivablePartyDebit = mvarIsReceivablePartyDebit
        End Get
        Set(ByVal Value As Byte)
            mvarIsReceivablePartyDebit = Value
        End Set
    End Property

    Public Property DrIntApplyPeriod() As Integer
        Get
            DrIntApplyPeriod = mvarDrIntApplyPeriod
        End Get
        Set(ByVal Value As Integer)
            mvarDrIntApplyPeriod = Value
        End Set
    End Property

    Public Property Purpose() As Short
        Get
            Purpose = mvarPurpose
        End Get
        Set(ByVal Value As Short)
            mvarPurpose = Value
        End Set
    End Property

    Public Property SubPurpose() As Short
        Get
            SubPurpose = mvarSubPurpose
        End Get
        Set(ByVal Value As Short)
            mvarSubPurpose = Value
        End Set
    End Property

    Public Property SSI() As Short
        Get
            SSI = mvarSSI
        End Get
        Set(ByVal Value As Short)
            mvarSSI = Value
        End Set
    End Property

    Public Property PrioritySector() As Short
        Get
            PrioritySector = mvarPrioritySector
        End Get
        Set(ByVal Value As Short)
            mvarPrioritySector = Value
        End Set
    End Property

    Public Property SubPrioritySector() As Short
        Get
            SubPrioritySector = mvarSubPrioritySector
        End Get
        Set(ByVal Value As Short)
            mvarSubPrioritySector = Value
        End Set
    End Property

    Public Property GovtGuarantee() As Short
        Get
            GovtGuarantee = mvarGovtGuarantee
        End Get
        Set(ByVal Value As Short)
            mvarGovtGuarantee = Value
        End Set
    End Property

    Public Property Refinance() As Short
        Get
            Refinance = mvarRefinance
        End Get
        Set(ByVal Value As Short)
            mvarRefinance = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes Short over a Byte field. A negative value, or one above 255, throws
    ''' OverflowException when set.
    ''' </summary>
    Public Property RestrictUnAuthoCrEntry() As Short
        Get
            RestrictUnAuthoCrEntry = mvarRestrictUnAuthoCrEntry
        End Get
        Set(ByVal Value As Short)
            mvarRestrictUnAuthoCrEntry = Value
        End Set
    End Property

    Public Property InstallmentType() As Short
        Get
            InstallmentType = mvarInstallmentType
        End Get
        Set(ByVal Value As Short)
            mvarInstallmentType = Value
        End Set
    End Property

    Public Property InstFrequency() As Short
        Get
            InstFrequency = mvarInstFrequency
        End Get
        Set(ByVal Value As Short)
            mvarInstFrequency = Value
        End Set
    End Property

    Public Property LoanType() As Short
        Get
            LoanType = mvarLoanType
        End Get
        Set(ByVal Value As Short)
            mvarLoanType = Value
        End Set
    End Property
    Public Property PeriodOfLoanYear() As Short
        Get
            PeriodOfLoanYear = mvarPeriodOfLoanYear
        End Get
        Set(ByVal Value As Short)
            mvarPeriodOfLoanYear = Value
        End Set
    End Property

    Public Property PeriodOfLoanMonth() As Short
        Get
            PeriodOfLoanMonth = mvarPeriodOfLoanMonth
        End Get
        Set(ByVal Value As Short)
            mvarPeriodOfLoanMonth = Value
        End Set
    End Property

    Public Property MorotoriumPeriodYear() As Short
        Get
            MorotoriumPeriodYear = mvarMorotoriumPeriodYear
        End Get
        Set(ByVal Value As Short)
            mvarMorotoriumPeriodYear = Value
        End Set
    End Property
    Public Property MorotoriumPeriodMonth() As Short
        Get
            MorotoriumPeriodMonth = mvarMorotoriumPeriodMonth
        End Get
        Set(ByVal Value As Short)
            mvarMorotoriumPeriodMonth = Value
        End Set
    End Property
    ''' <summary>
    ''' FillRs stores 0 as DBNull, and FillProperties reads DBNull back as 0, so in the table a
    ''' missing value stands for 0.
    ''' </summary>
    Public Property AllowChanges() As Short
        Get
            AllowChanges = mvarAllowChanges
        End Get
        Set(ByVal Value As Short)
            mvarAllowChanges = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns True only when the data layer yields at least one row; the properties are then
    ''' filled from the first row. When nothing matches, the result stays False and the properties
    ''' keep their earlier values. rsMain is still replaced by the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal AcType As Integer, ByVal CurrencyCode As String) As Boolean
        Dim rsInt As dLoanAccountTypePara
        Try
            rsInt = New dLoanAccountTypePara
            ' Only Rows(0) is copied into properties. If several rows come back, the rest stay in
            ' rsMain and are passed back to the data layer by InsertUpdateRecord on save.
            rsMain = rsInt.GetRecord(AcType, CurrencyCode, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordNew", g_modName)
        Finally
            ' Only drops the local reference to the data-layer object; nothing is disposed here.
            rsInt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies rsMain.Rows(0) into the fields, turning each DBNull into 0, or into an empty string
    ''' for CurrencyCode, so no typed property ever receives DBNull. IIf returns Object, and under
    ''' Option Strict Off the assignment converts it to the property type. A column value that
    ''' cannot convert, or is out of range, throws here. Both IIf branches are always evaluated,
    ''' which does no harm because each is a plain column read.
    ''' </summary>
    Private Sub FillProperties()
        Dim dr As DataRow
        dr = rsMain.Rows(0)
        AcTypeCode = IIf(IsDBNull(dr("AcType")), 0, dr("AcType"))
        CurrencyCode = IIf(IsDBNull(dr("CurrencyCode")), "", dr("CurrencyCode"))
        BadDebtsPercentage = IIf(IsDBNull(dr("RatePer")), 0, dr("RatePer"))
        BadDebtsProvisionPL = IIf(IsDBNull(dr("DebitPLAc")), 0, dr("DebitPLAc"))
        BadDebtsProvisionGL = IIf(IsDBNull(dr("CreditGLAc")), 0, dr("CreditGLAc"))

        ' Dates use GetDateFromDB instead of the IsDBNull pattern. FillRs converts them back with
        ' GetDateForDB, so these two helpers must stay paired.
        ProvisionDate = GetDateFromDB(dr("ProvDate"))

        ProvisionFrequency = IIf(IsDBNull(dr("ProvFreq")), 0, dr("ProvFreq"))
        NextProvisionDate = GetDateFromDB(dr("NextProvDate"))
        OperatorCode = IIf(IsDBNull(dr("Opr")), 0, dr("Opr"))
        ' The column is BadDebtPareReq while the property is BadDebtsParaRequired. FillRs and
        ' RecordChanges use the same column name, so all three places must change together.
        BadDebtsParaRequired = IIf(IsDBNull(dr("BadDebtPareReq")), 0, dr("BadDebtPareReq"))
        IsOnlyforMarried = IIf(IsDBNull(dr("IsOnlyforMarried")), 0, dr("IsOnlyforMarried"))
        LimitforJointMember = IIf(IsDBNull(dr("LimitforJointMember")), 0, dr("LimitforJointMember"))
        IsGoldMaxplus = IIf(IsDBNull(dr("IsGoldMaxplus")), 0, dr("IsGoldMaxplus"))
        DrIntApplyPeriod = IIf(IsDBNull(dr("DrIntApplyPeriod")), 0, dr("DrIntApplyPeriod"))
        IsReceivablePartyDebit = IIf(IsDBNull(dr("IsReceivablePartyDebit")), 0, dr("IsReceivablePartyDebit"))

        Purpose = IIf(IsDBNull(dr("Purpose")), 0, dr("Purpose"))
        SubPurpose = IIf(IsDBNull(dr("SubPurpose")), 0, dr("SubPurpose"))
        PrioritySector = IIf(IsDBNull(dr("PrioritySector")), 0, dr("PrioritySector"))
        ' SubPrioritySector maps to the SubSector column, which FillRs and RecordChanges write as
        ' subsector. DataRow lookup by name falls back to a case-insensitive match, so both
        ' spellings reach the same column.
        SubPrioritySector = IIf(IsDBNull(dr("SubSector")), 0, dr("SubSector"))
        GovtGuarantee = IIf(IsDBNull(dr("GovtGuarantee")), 0, dr("GovtGuarantee"))
        SSI = IIf(IsDBNull(dr("SSI")), 0, dr("SSI"))
        Refinance = IIf(IsDBNull(dr("Refinance")), 0, dr("Refinance"))

        RestrictUnAuthoCrEntry = IIf(IsDBNull(dr("RestrictUnAuthoCrEntry")), 0, dr("RestrictUnAuthoCrEntry"))

        ' From here on, fields are assigned directly instead of through their properties. Those
        ' properties add no logic, so the effect is the same as in the lines above.
        mvarInstallmentType = IIf(IsDBNull(dr("InstallmentType")), 0, dr("InstallmentType"))
        mvarInstFrequency = IIf(IsDBNull(dr("InstFrequency")), 0, dr("InstFrequency"))
        mvarLoanType = IIf(IsDBNull(dr("LoanType")), 0, dr("LoanType"))
        mvarPeriodOfLoanYear = IIf(IsDBNull(dr("PeriodOfLoanYear")), 0, dr("PeriodOfLoanYear"))
        mvarPeriodOfLoanMonth = IIf(IsDBNull(dr("PeriodOfLoanMonth")), 0, dr("PeriodOfLoanMonth"))

        mvarMorotoriumPeriodYear = IIf(IsDBNull(dr("MorotoriumPeriodYear")), 0, dr("MorotoriumPeriodYear"))
        mvarMorotoriumPeriodMonth = IIf(IsDBNull(dr("MorotoriumPeriodMonth")), 0, dr("MorotoriumPeriodMonth"))


        ' A DBNull here means AllowChanges 0, matching the way FillRs writes 0 as DBNull.
        mvarAllowChanges = IIf(IsDBNull(dr("AllowChanges")), 0, dr("AllowChanges"))
    End Sub
    ''' <summary>
    ''' Writes every field back into rsMain.Rows(0), the reverse of FillProperties. It must run
    ''' after RecordChanges, because RecordChanges reads the old values from this same row. Only
    ''' Rows(0) is written, so in insert mode the added row is filled only when the table held no
    ''' rows before it.
    ''' </summary>
    Private Sub FillRs()
        Dim dr As DataRow
        dr = rsMain.Rows(0)
        dr("AcType") = AcTypeCode
        ' For example, an empty CurrencyCode is stored as DBNull, while any other string is stored
        ' unchanged.
        dr("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
        dr("RatePer") = BadDebtsPercentage
        dr("DebitPLAc") = BadDebtsProvisionPL
        dr("CreditGLAc") = BadDebtsProvisionGL
        dr("ProvDate") = GetDateForDB(ProvisionDate)

        dr("ProvFreq") = ProvisionFrequency
        dr("NextProvDate") = GetDateForDB(NextProvisionDate)
        dr("Opr") = OperatorCode
        dr("BadDebtPareReq") = BadDebtsParaRequired
        dr("IsOnlyforMarried") = IsOnlyforMarried
        dr("LimitforJointMember") = LimitforJointMember
        ' Written from the Decimal property, so the column receives the rounded whole number kept
        ' in the Short field.
        dr("IsGoldMaxplus") = IsGoldMaxplus
        dr("DrIntApplyPeriod") = DrIntApplyPeriod
        dr("IsReceivablePartyDebit") = IsReceivablePartyDebit


        dr("Purpose") = Purpose
        ' Written as subpurpose while FillProperties reads SubPurpose; the name lookup ignores
        ' case when there is no exact match.
        dr("subpurpose") = SubPurpose
        dr("SSI") = SSI
        dr("PrioritySector") = PrioritySector
        dr("subsector") = SubPrioritySector
        dr("Refinance") = Refinance
        dr("GovtGuarantee") = GovtGuarantee
        dr("RestrictUnAuthoCrEntry") = RestrictUnAuthoCrEntry

        dr("InstallmentType") = mvarInstallmentType
        dr("InstFrequency") = mvarInstFrequency
        dr("LoanType") = mvarLoanType
        dr("PeriodOfLoanYear") = mvarPeriodOfLoanYear
        dr("PeriodOfLoanMonth") = mvarPeriodOfLoanMonth

        dr("MorotoriumPeriodYear") = mvarMorotoriumPeriodYear
        dr("MorotoriumPeriodMonth") = mvarMorotoriumPeriodMonth
        ' For example, AllowChanges 0 writes DBNull and AllowChanges 1 writes 1. FillProperties
        ' maps the DBNull back to 0.
        dr("AllowChanges") = IIf(mvarAllowChanges = 0, DBNull.Value, mvarAllowChanges)
    End Sub

    ''' <summary>
    ''' In new mode this adds a row and logs one creation entry. In edit mode it needs an earlier
    ''' successful GetRecord and logs each changed field. Errors are rethrown through LANVOVEXError
    ''' rather than returned as False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        ' Data-layer object that performs the actual save of rsMain; the variable name does not
        ' reflect its type.
        Dim rsBranch As dLoanAccountTypePara

        ' Stays 0 when the currency lookup finds nothing, and that 0 is then logged with the
        ' creation entry.
        Dim intCurrencyCode As Integer

        Dim rsCurrency As bCurrency
        Try
            rsBranch = New dLoanAccountTypePara
            ' For an insert, or once Dispose has set rsMain to Nothing, GetRecord is called with
            ' account type 0 and currency "-1". This makes rsMain the data layer's table with its
            ' columns, which FillRs writes into; a plain new DataTable has no columns, and those
            ' writes would fail. Or evaluates both sides, which is harmless here.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                Call GetRecord(0, "-1")
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The new row gets the table's column defaults; FillRs then overwrites every
                ' column it names.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' Edit mode needs an earlier GetRecord call that found a row. rsMain starts as an
                ' empty table, and GetRecord replaces it even when nothing matches. In either case
                ' Rows(0) throws here, and the error is wrapped by LANVOVEXError.
                dr = rsMain.Rows(0)
            End If

            ' RecordChanges must run before FillRs, because it compares the row as loaded with the
            ' new property values. For example, with RatePer loaded as 2.5 and BadDebtsPercentage
            ' set to 3, one entry is logged with old 2.5 and new 3. Running FillRs first would
            ' compare 3 with 3 and log nothing.
            If UpdateMode = DataUpdateEnum.Update Then RecordChanges()
            Call FillRs()
            ' The whole rsMain table is passed on, including any extra rows GetRecord returned.
            ' The data layer's result becomes the method's return value.
            Dim bln As Boolean = rsBranch.InsertUpdateRecord(rsMain)

            ' The creation entry is written only in insert mode, after the save call returns,
            ' whatever value bln holds. Updates are instead logged field by field before the save.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsCurrency = New bCurrency
                If rsCurrency.GetRecord(CurrencyCode) Then intCurrencyCode = rsCurrency.NumCode
                rsCurrency = Nothing
                ' Unlike the update entries, no batch ID or working date is passed here. The
                ' account type fills the key and reference arguments, and the operator fills both
                ' operator arguments.
                ADDChangeHistory(9999, "accounttypeLoan", "AcType", AcTypeCode, "New AcType " & AcTypeCode, AcTypeCode, intCurrencyCode, OperatorCode, OperatorCode, 1, CorrectedNode, AcTypeCode, intCurrencyCode, Nothing, Nothing, 0)
            End If
            Return bln

        Catch ex As Exception
            InsertUpdateRecord = False
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        Finally
            ' Releases the reference to the data-layer object on both the success and the failure
            ' path.
            rsBranch = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks the data layer for the currency code stored for AcType, without touching rsMain or any
    ''' property, so it can be called at any point. Errors are wrapped under the label GetRecordNew,
    ''' the same label GetRecord uses.
    ''' </summary>
    Public Function GetCurrencyCode(ByVal AcType As Long) As String
        Dim rsInt As dLoanAccountTypePara
        Dim rs As DataTable = New DataTable

        Try
            rsInt = New dLoanAccountTypePara
            GetCurrencyCode = rsInt.GetCurrencyCode(AcType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordNew", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs the shared cleanup once and tells the garbage collector that finalization is not needed
    ''' for this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposing argument is not consulted, so both call paths do the same work. Afterwards
    ''' rsMain is Nothing, so a later InsertUpdateRecord takes the GetRecord(0, "-1") path, and an
    ''' update on this instance then works only if that lookup returns a row.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not (Me.disposed) Then
            ' The flag is set before any cleanup, so a second call skips everything even if the
            ' first one threw part-way.
            Me.disposed = True
            ' Dispose managed resources.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes one change-history entry for each compared column whose value in rsMain.Rows(0)
    ''' differs from the matching property. All entries share one new batch ID and the working date
    ''' from FetchWorkingDate. Old values are read through GetDoubleValue, GetLongValue,
    ''' GetIntegerValue, GetShortValue or GetDecimalValue so they compare in the property's type;
    ''' dates go through AreOldDateNewDateDiffer. AcType, CurrencyCode and Opr are not compared.
    ''' </summary>
    Private Sub RecordChanges()
        Dim rsOld As DataTable
        Dim udtChangeHistory As bChangeHistory
        Dim dtmEffectiveDate As Object

        Dim intCurrencyCode As Short
        Dim rsCurrency As bCurrency
        Try

            ' Fetched once, then stamped as the effective date on every entry this call writes.
            dtmEffectiveDate = FetchWorkingDate(9999)
            ' A new batch number is drawn on every call, even when no field differs, and stored in
            ' the public iBatchID.
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            rsCurrency = New bCurrency
            ' Stays 0 if the currency is not found. Here the variable is a Short, so the numeric
            ' code must fit that range, whereas InsertUpdateRecord keeps it in an Integer.
            If rsCurrency.GetRecord(CurrencyCode) Then intCurrencyCode = rsCurrency.NumCode
            rsCurrency = Nothing
            ' rsOld refers to the same table as rsMain and is not a copy, so it always shows the
            ' same row values.
            rsOld = rsMain
            udtChangeHistory = New bChangeHistory

            With udtChangeHistory

                ' For example, RatePer 2.5 in the row with BadDebtsPercentage 2.5 logs nothing. A
                ' new value of 2.75 logs old 2.5 and new 2.75, together with their text labels.
                ' Each later block follows this pattern for its own column.
                If (GetDoubleValue(rsMain.Rows(0)("RatePer")) <> BadDebtsPercentage) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "RatePer", GetDoubleValue(rsMain.Rows(0)("RatePer")), "Old BadDebtsPercentage : " & GetDoubleValue(rsMain.Rows(0)("RatePer")), BadDebtsPercentage, "New BadDebtsPercentage: " & BadDebtsPercentage, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetLongValue(rsMain.Rows(0)("DebitPLAc")) <> BadDebtsProvisionPL) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "DebitPLAc", GetLongValue(rsMain.Rows(0)("DebitPLAc")), "Old BadDebtsProvisionPL : " & GetLongValue(rsMain.Rows(0)("DebitPLAc")), BadDebtsProvisionPL, "New BadDebtsProvisionPL: " & BadDebtsProvisionPL, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetLongValue(rsMain.Rows(0)("CreditGLAc")) <> BadDebtsProvisionGL) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "CreditGLAc", GetLongValue(rsMain.Rows(0)("CreditGLAc")), "Old BadDebtsProvisionGL : " & GetLongValue(rsMain.Rows(0)("CreditGLAc")), BadDebtsProvisionGL, "New BadDebtsProvisionGL: " & BadDebtsProvisionGL, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                Dim strOldDate As String
                Dim strNewDate As String
                ' The helper decides whether the two dates differ and fills strOldDate and
                ' strNewDate, which are logged in place of the raw values. The same two variables
                ' are reused for NextProvDate below.
                If Me.AreOldDateNewDateDiffer(rsMain.Rows(0)("ProvDate"), ProvisionDate, strOldDate, strNewDate) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "ProvDate", strOldDate, "Old ProvDate : " & strOldDate, strNewDate, "New ProvDate : " & strNewDate, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                ' The row value is read as Integer to match ProvisionFrequency, which narrows the
                ' Long field the same way.
                If (GetIntegerValue(rsMain.Rows(0)("ProvFreq")) <> ProvisionFrequency) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "ProvFreq", GetIntegerValue(rsMain.Rows(0)("ProvFreq")), "Old ProvisionFrequency : " & GetIntegerValue(rsMain.Rows(0)("ProvFreq")), ProvisionFrequency, "New ProvisionFrequency: " & ProvisionFrequency, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If Me.AreOldDateNewDateDiffer(rsMain.Rows(0)("NextProvDate"), NextProvisionDate, strOldDate, strNewDate) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "NextProvDate", strOldDate, "Old NextProvDate : " & strOldDate, strNewDate, "New NextProvDate : " & strNewDate, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetIntegerValue(rsMain.Rows(0)("BadDebtPareReq")) <> BadDebtsParaRequired) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "BadDebtPareReq", GetIntegerValue(rsMain.Rows(0)("BadDebtPareReq")), "Old BadDebtsParaRequired : " & GetIntegerValue(rsMain.Rows(0)("BadDebtPareReq")), BadDebtsParaRequired, "New BadDebtsParaRequired: " & BadDebtsParaRequired, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("IsOnlyforMarried")) <> IsOnlyforMarried) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "IsOnlyforMarried", GetShortValue(rsMain.Rows(0)("IsOnlyforMarried")), "Old IsOnlyforMarried : " & GetShortValue(rsMain.Rows(0)("IsOnlyforMarried")), IsOnlyforMarried, "New IsOnlyforMarried: " & IsOnlyforMarried, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetDecimalValue(rsMain.Rows(0)("LimitforJointMember")) <> LimitforJointMember) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "LimitforJointMember", GetDecimalValue(rsMain.Rows(0)("LimitforJointMember")), "Old LimitforJointMember : " & GetDecimalValue(rsMain.Rows(0)("LimitforJointMember")), LimitforJointMember, "New LimitforJointMember: " & LimitforJointMember, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                ' Compared as Decimal to match the IsGoldMaxplus property, although the underlying
                ' field holds a whole Short value.
                If (GetDecimalValue(rsMain.Rows(0)("IsGoldMaxplus")) <> IsGoldMaxplus) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "IsGoldMaxplus", GetDecimalValue(rsMain.Rows(0)("IsGoldMaxplus")), "Old IsGoldMaxplus : " & GetDecimalValue(rsMain.Rows(0)("IsGoldMaxplus")), IsGoldMaxplus, "New IsGoldMaxplus: " & IsGoldMaxplus, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetIntegerValue(rsMain.Rows(0)("DrIntApplyPeriod")) <> DrIntApplyPeriod) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "DrIntApplyPeriod", GetIntegerValue(rsMain.Rows(0)("DrIntApplyPeriod")), "Old DrIntApplyPeriod : " & GetIntegerValue(rsMain.Rows(0)("DrIntApplyPeriod")), DrIntApplyPeriod, "New DrIntApplyPeriod: " & DrIntApplyPeriod, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                ' The Byte property widens to Short for this comparison, so both sides are
                ' compared as whole numbers.
                If (GetShortValue(rsMain.Rows(0)("IsReceivablePartyDebit")) <> IsReceivablePartyDebit) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "IsReceivablePartyDebit", GetShortValue(rsMain.Rows(0)("IsReceivablePartyDebit")), "Old IsReceivablePartyDebit : " & GetShortValue(rsMain.Rows(0)("IsReceivablePartyDebit")), IsReceivablePartyDebit, "New IsReceivablePartyDebit: " & IsReceivablePartyDebit, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("Purpose")) <> Purpose) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "Purpose", GetShortValue(rsMain.Rows(0)("Purpose")), "Old Purpose : " & GetShortValue(rsMain.Rows(0)("Purpose")), Purpose, "New Purpose: " & Purpose, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("SubPurpose")) <> SubPurpose) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "SubPurpose", GetShortValue(rsMain.Rows(0)("SubPurpose")), "Old SubPurpose : " & GetShortValue(rsMain.Rows(0)("SubPurpose")), SubPurpose, "New SubPurpose: " & SubPurpose, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("SSI")) <> SSI) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "SSI", GetShortValue(rsMain.Rows(0)("SSI")), "Old SSI : " & GetShortValue(rsMain.Rows(0)("SSI")), SSI, "New SSI: " & SSI, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("PrioritySector")) <> PrioritySector) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "PrioritySector", GetShortValue(rsMain.Rows(0)("PrioritySector")), "Old PrioritySector : " & GetShortValue(rsMain.Rows(0)("PrioritySector")), PrioritySector, "New PrioritySector: " & PrioritySector, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                ' Logged under the lowercase column name subsector, with the label
                ' subprioritysector rather than the property name.
                If (GetShortValue(rsMain.Rows(0)("subsector")) <> SubPrioritySector) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "subsector", GetShortValue(rsMain.Rows(0)("subsector")), "Old subprioritysector : " & GetShortValue(rsMain.Rows(0)("subsector")), SubPrioritySector, "New subprioritysector: " & SubPrioritySector, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("Refinance")) <> Refinance) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "Refinance", GetShortValue(rsMain.Rows(0)("Refinance")), "Old Refinance : " & GetShortValue(rsMain.Rows(0)("Refinance")), Refinance, "New Refinance: " & Refinance, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("GovtGuarantee")) <> GovtGuarantee) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "GovtGuarantee", GetShortValue(rsMain.Rows(0)("GovtGuarantee")), "Old GovtGuarantee : " & GetShortValue(rsMain.Rows(0)("GovtGuarantee")), GovtGuarantee, "New GovtGuarantee: " & GovtGuarantee, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                ' Compared as Short against a property backed by a Byte, so the old column value
                ' must also fit 0 to 255 to match.
                If (GetShortValue(rsMain.Rows(0)("RestrictUnAuthoCrEntry")) <> RestrictUnAuthoCrEntry) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "RestrictUnAuthoCrEntry", GetShortValue(rsMain.Rows(0)("RestrictUnAuthoCrEntry")), "Old RestrictUnAuthoCrEntry : " & GetShortValue(rsMain.Rows(0)("RestrictUnAuthoCrEntry")), RestrictUnAuthoCrEntry, "New RestrictUnAuthoCrEntry: " & RestrictUnAuthoCrEntry, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If


                If (GetShortValue(rsMain.Rows(0)("InstallmentType")) <> InstallmentType) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "InstallmentType", GetShortValue(rsMain.Rows(0)("InstallmentType")), "Old InstallmentType : " & GetShortValue(rsMain.Rows(0)("InstallmentType")), InstallmentType, "New InstallmentType: " & InstallmentType, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("InstFrequency")) <> InstFrequency) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "InstFrequency", GetShortValue(rsMain.Rows(0)("InstFrequency")), "Old InstFrequency : " & GetShortValue(rsMain.Rows(0)("InstFrequency")), InstFrequency, "New InstFrequency: " & InstFrequency, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("LoanType")) <> LoanType) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "LoanType", GetShortValue(rsMain.Rows(0)("LoanType")), "Old LoanType : " & GetShortValue(rsMain.Rows(0)("LoanType")), LoanType, "New LoanType: " & LoanType, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

                If (GetShortValue(rsMain.Rows(0)("PeriodOfLoanYear")) <> PeriodOfLoanYear) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "PeriodOfLoanYear", GetShortValue(rsMain.Rows(0)("PeriodOfLoanYear")), "Old PeriodOfLoanYear : " & GetShortValue(rsMain.Rows(0)("PeriodOfLoanYear")), PeriodOfLoanYear, "New PeriodOfLoanYear: " & PeriodOfLoanYear, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If


                If (GetShortValue(rsMain.Rows(0)("PeriodOfLoanMonth")) <> PeriodOfLoanMonth) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "PeriodOfLoanMonth", GetShortValue(rsMain.Rows(0)("PeriodOfLoanMonth")), "Old PeriodOfLoanMonth : " & GetShortValue(rsMain.Rows(0)("PeriodOfLoanMonth")), PeriodOfLoanMonth, "New PeriodOfLoanMonth: " & PeriodOfLoanMonth, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If
                If (GetShortValue(rsMain.Rows(0)("MorotoriumPeriodYear")) <> MorotoriumPeriodYear) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "MorotoriumPeriodYear", GetShortValue(rsMain.Rows(0)("MorotoriumPeriodYear")), "Old MorotoriumPeriodYear : " & GetShortValue(rsMain.Rows(0)("MorotoriumPeriodYear")), MorotoriumPeriodYear, "New MorotoriumPeriodYear: " & MorotoriumPeriodYear, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If


                If (GetShortValue(rsMain.Rows(0)("MorotoriumPeriodMonth")) <> MorotoriumPeriodMonth) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "MorotoriumPeriodMonth", GetShortValue(rsMain.Rows(0)("MorotoriumPeriodMonth")), "Old MorotoriumPeriodMonth : " & GetShortValue(rsMain.Rows(0)("MorotoriumPeriodMonth")), MorotoriumPeriodMonth, "New MorotoriumPeriodMonth: " & MorotoriumPeriodMonth, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If
                ' FillRs stores AllowChanges 0 as DBNull. Whether an unchanged 0 counts as a
                ' difference therefore depends on how GetShortValue reads DBNull.
                If (GetShortValue(rsMain.Rows(0)("AllowChanges")) <> AllowChanges) Then
                    bDataChanged = True
                    .AddChanges(9999, iBatchID, "accounttypeLoan", "AllowChanges", GetShortValue(rsMain.Rows(0)("AllowChanges")), "Old AllowChanges : " & GetShortValue(rsMain.Rows(0)("AllowChanges")), AllowChanges, "New AllowChanges: " & AllowChanges, AcTypeCode, intCurrencyCode, dtmEffectiveDate, OperatorCode, OperatorCode, 1, CorrectedNode, DBNull.Value, AcTypeCode, intCurrencyCode, Nothing, Nothing)
                End If

            End With

            ' Drops only the alias; rsMain still holds the row, which FillRs overwrites next.
            rsOld = Nothing
        Catch ex As Exception
            ' Errors from the lookups, the batch number or any AddChanges call are wrapped here.
            ' InsertUpdateRecord then wraps them again before they reach the caller.
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try

    End Sub


End Class
