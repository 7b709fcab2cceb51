' Loads and saves one customer-defaults setting through a new CBSData dCustomerDefaults object per
' call: a template ID, a customer field code, Visible, Required and Mandatary flags and a default
' value. It also carries a large set of customer properties and fields that none of its methods
' touches. GetRecord asks the data layer for a table, keeps it in rsMain and, when the table has a
' row, copies row 0 into the six setting properties through FillProperties. InsertUpdateRecord
' runs the other way: FillRs writes the properties into row 0 of rsMain, the whole table goes to
' the data layer, and FillProperties reloads the properties from that row. rsMain is the state
' these calls share, so an update must follow a successful GetRecord, while Insert builds its own
' row first. GetList hands back the data layer's table and leaves rsMain and the properties alone.
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bCustomerDefaults
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Every method passes this to LANVOVEXError so wrapped errors name this class; keep it in step
    ''' with the namespace and class name if either is renamed.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerDefaults"


    ''' <summary>
    ''' Backing fields for the six setting properties. In this file FillProperties is the only code
    ''' that loads them from data and FillRs the only code that writes them into rsMain. A column
    ''' added to the setting therefore needs a field here, a property, and a line in both of those
    ''' methods.
    ''' </summary>
    Private mvarTemplateID As Integer
    Private mvarCustFieldCode As Integer
    Private mvarVisible As Integer
    Private mvarRequired As Integer
    Private mvarMandatary As Integer
    ''' <summary>
    ''' Starts as Nothing, the String default, until a caller sets DefaultValue or FillProperties
    ''' loads it. After a load it is never Nothing, because a DBNull column becomes an empty string.
    ''' </summary>
    Private mvarDefaultValue As String


    ''' <summary>
    ''' Table shared by GetRecord, InsertUpdateRecord, FillProperties and FillRs. Only row 0 is ever
    ''' read or written. Each GetRecord and each Insert replaces the whole table, so a row loaded
    ''' earlier does not survive either call.
    ''' </summary>
    Private rsMain As DataTable

    '*** Properites

    Public Property TemplateID() As Integer
        Get
            ' Integer here, but GetRecord takes the template code as Short. A TemplateID of 40000
            ' can be stored and saved, yet cannot be passed back to GetRecord, since Short stops
            ' at 32767.
            TemplateID = mvarTemplateID
        End Get
        Set(ByVal Value As Integer)

            mvarTemplateID = Value
        End Set
    End Property


    ''' <summary>
    ''' Same width mismatch as TemplateID: the property is Integer, while GetRecord's pCustFieldCode
    ''' is Short.
    ''' </summary>
    Public Property CustFieldCode() As Integer
        Get
            CustFieldCode = mvarCustFieldCode
        End Get
        Set(ByVal Value As Integer)

            mvarCustFieldCode = Value
        End Set
    End Property


    ''' <summary>
    ''' No range check: any Integer is kept, and FillRs writes it into the Visible column unchanged.
    ''' The same holds for Required and Mandatary below.
    ''' </summary>
    Public Property Visible() As Integer
        Get
            Visible = mvarVisible
        End Get
        Set(ByVal Value As Integer)

            mvarVisible = Value
        End Set
    End Property


    Public Property Required() As Integer
        Get
            Required = mvarRequired
        End Get
        Set(ByVal Value As Integer)

            mvarRequired = Value
        End Set
    End Property

    Public Property Mandatary() As Integer
        Get
            Mandatary = mvarMandatary
        End Get
        Set(ByVal Value As Integer)

            mvarMandatary = Value
        End Set
    End Property

    ''' <summary>
    ''' Can return Nothing when the object has not been loaded and no caller has set it; see
    ''' mvarDefaultValue.
    ''' </summary>
    Public Property DefaultValue() As String
        Get
            DefaultValue = mvarDefaultValue
        End Get
        Set(ByVal Value As String)

            mvarDefaultValue = Value
        End Set
    End Property


    ''' <summary>
    ''' Precondition: rsMain is not Nothing and has at least one row. Nothing raises
    ''' NullReferenceException, zero rows raise IndexOutOfRangeException, and both leave through
    ''' LANVOVEXError. Rows after row 0 are ignored. GetRecord calls this only after checking the
    ''' row count, and InsertUpdateRecord calls it only after FillRs has already used row 0.
    ''' </summary>
    Private Sub FillProperties()
        Dim dRow As DataTable
        Try
            dRow = rsMain
            With dRow
                ' IIf evaluates both arguments before choosing, so each column is read twice and a
                ' missing column name throws even when the value would be DBNull. The Object
                ' result is converted to Integer on assignment: DBNull gives 0 and 5 gives 5. A
                ' Boolean True would give -1, and non-numeric text throws InvalidCastException.
                TemplateID = IIf(IsDBNull(.Rows(0).Item("TemplateID")), 0, .Rows(0).Item("TemplateID"))
                CustFieldCode = IIf(IsDBNull(.Rows(0).Item("CustFieldCode")), 0, .Rows(0).Item("CustFieldCode"))
                Visible = IIf(IsDBNull(.Rows(0).Item("Visible")), 0, .Rows(0).Item("Visible"))
                Required = IIf(IsDBNull(.Rows(0).Item("Required")), 0, .Rows(0).Item("Required"))
                Mandatary = IIf(IsDBNull(.Rows(0).Item("Mandatary")), 0, .Rows(0).Item("Mandatary"))
                ' DBNull gives an empty string. Any other value is converted to its String form,
                ' so a numeric column value of 12 becomes "12".
                DefaultValue = IIf(IsDBNull(.Rows(0).Item("DefaultValue")), "", .Rows(0).Item("DefaultValue"))

            End With
            ' Clears only the local alias; rsMain still holds the same table.
            dRow = Nothing
        Catch exc As Exception
            ' The exception returned by LANVOVEXError, built from the original exception, this
            ' method's name and gModuleName, is thrown in place of the original.
            Throw LANVOVEXError(exc, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the six setting properties into the first row of rsMain, the reverse of
    ''' FillProperties. rsMain must hold at least one row with columns of these names, or the lookup
    ''' throws and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Dim dRow As DataTable
        Try
            dRow = rsMain
            With dRow
                ' Each IIf yields the property's own value whichever branch is taken. A zero is
                ' therefore stored as 0, not DBNull, and reading it back through FillProperties
                ' gives the same 0.
                .Rows(0).Item("TemplateID") = IIf(TemplateID = 0, 0, TemplateID)
                .Rows(0).Item("CustFieldCode") = IIf(CustFieldCode = 0, 0, CustFieldCode)
                .Rows(0).Item("Visible") = IIf(Visible = 0, 0, Visible)
                .Rows(0).Item("Required") = IIf(Required = 0, 0, Required)
                .Rows(0).Item("Mandatary") = IIf(Mandatary = 0, 0, Mandatary)
                ' A DefaultValue that was never set is Nothing, and in VB Nothing = "" is True. So
                ' IIf picks "" and the column receives an empty string rather than DBNull. This
                ' matches what FillProperties turns a DBNull back into.
                .Rows(0).Item("DefaultValue") = IIf(DefaultValue = "", "", DefaultValue)

            End With
            dRow = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Each call creates a fresh data-layer object and returns its table directly. Neither rsMain
    ''' nor any property changes, so GetList can be called at any point between GetRecord and
    ''' InsertUpdateRecord.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim dtList As New DataTable
        Dim objdCustomerDefaults As Solroza.Banking.CBS.CBSData.dCustomerDefaults

        Try
            objdCustomerDefaults = New Solroza.Banking.CBS.CBSData.dCustomerDefaults

            dtList = objdCustomerDefaults.GetList()
            ' The Return value is evaluated before the Finally block runs. Setting dtList to
            ' Nothing there therefore does not clear the table the caller receives.
            Return dtList
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", gModuleName)
        Finally
            dtList = Nothing
            objdCustomerDefaults = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns True only when the data layer gives back a table with at least one row; the six
    ''' properties are then refreshed from row 0. On False the properties keep whatever values they
    ''' held before the call.
    ''' </summary>
    Public Function GetRecord(pTemplateCode As Short, pCustFieldCode As Short, Optional dt As DataTable = Nothing) As Boolean
        Dim objdCustomerDefaults As Solroza.Banking.CBS.CBSData.dCustomerDefaults
        Try
            objdCustomerDefaults = New Solroza.Banking.CBS.CBSData.dCustomerDefaults

            objdCustomerDefaults = New Solroza.Banking.CBS.CBSData.dCustomerDefaults
            ' rsMain is overwritten before the row check, so a miss also discards any row loaded
            ' earlier. Example: GetRecord(3, 7) returns an empty table, giving False and an empty
            ' rsMain. A following InsertUpdateRecord in update mode then fails in FillRs at
            ' Rows(0), and the error is rethrown.
            rsMain = objdCustomerDefaults.GetRecord(pTemplateCode, pCustFieldCode, Nothing)

            ' False is set only after the data call returns, so an exception from that call leaves
            ' through LANVOVEXError instead of returning False.
            GetRecord = False
            ' A Nothing result and an empty table are treated alike: both leave the return value
            ' False and skip FillProperties.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            objdCustomerDefaults = Nothing
        Catch exc As Exception
            ' Errors from the data call or from FillProperties are rethrown through LANVOVEXError
            ' tagged with this method's name.
            Throw LANVOVEXError(exc, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values through rsMain. For any mode other than Add, rsMain must
    ''' already hold a row from a successful GetRecord. If it is Nothing or empty, FillRs fails and
    ''' the error is rethrown through LANVOVEXError. UpdateMode is passed ByRef but is only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objdCustomerDefaults As New Solroza.Banking.CBS.CBSData.dCustomerDefaults
        Try
            objdCustomerDefaults = New Solroza.Banking.CBS.CBSData.dCustomerDefaults

            If UpdateMode = DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The lookup goes to the data layer directly, so a row it finds does not replace
                ' the caller's property values.
                rsMain = objdCustomerDefaults.GetRecord(0, 0, Nothing)
                ' NewRow takes its columns from the table the lookup returned, so that table
                ' supplies the schema FillRs writes into. If the lookup returns Nothing, this line
                ' raises NullReferenceException, which is rethrown. Columns in the new row start
                ' at their defaults, which is DBNull unless the table defines otherwise.
                Dim dr As DataRow = rsMain.NewRow
                ' The new row goes before any rows the lookup returned, as FillRs and
                ' FillProperties touch only row 0.
                rsMain.Rows.InsertAt(dr, 0)
            End If

            ' Row 0 is the fresh row for Insert and the row GetRecord loaded for any other mode.
            ' In both cases all six properties overwrite it.
            FillRs()
            ' The whole table goes to the data layer with every row it holds, and that call's
            ' Boolean becomes this method's result. An exception here skips the reload below.
            InsertUpdateRecord = objdCustomerDefaults.InsertUpdateRecord(rsMain)

            ' Re-reads row 0 after the save, so the properties match the row as it stands once the
            ' data-layer call has returned.
            FillProperties()

            objdCustomerDefaults = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' From here to ContactAddress3 each property only stores and returns its field. No method in
    ''' this file reads or writes them, so GetRecord and InsertUpdateRecord neither fill nor save
    ''' them; they hold only what a caller assigns.
    ''' </summary>
    Public Property CustomerType() As Short
        Get
            CustomerType = mvarCustomerType
        End Get
        Set(ByVal Value As Short)

            mvarCustomerType = Value
        End Set
    End Property

    ''' <summary>
    ''' VB names are case-insensitive, so TITLE, Title and title all reach this property, which is
    ''' backed by mvarTitle.
    ''' </summary>
    Public Property TITLE() As String
        Get
            TITLE = mvarTitle
        End Get
        Set(ByVal Value As String)

            mvarTitle = Value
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

    Public Property ShortName() As String
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal Value As String)

            mvarShortName = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object, so any value is accepted as is, including Nothing, with no date check. A
    ''' reader must test and convert the value itself. AnniversaryDate and the passport dates below
    ''' work the same way.
    ''' </summary>
    Public Property BirthDate() As Object
        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal Value As Object)

            mvarBirthDate = Value
        End Set
    End Property

    Public Property AnniversaryDate() As Object
        Get
            AnniversaryDate = mvarAnniversaryDate
        End Get
        Set(ByVal Value As Object)

            mvarAnniversaryDate = Value
        End Set
    End Property

    Public Property Sex() As String
        Get
            Sex = mvarSex
        End Get
        Set(ByVal Value As String)

            mvarSex = Value
        End Set
    End Property

    Public Property ResAddress1() As String
        Get
            ResAddress1 = mvarResAddress1
        End Get
        Set(ByVal Value As String)

            mvarResAddress1 = Value
        End Set
    End Property

    Public Property ResAddress2() As String
        Get
            ResAddress2 = mvarResAddress2
        End Get
        Set(ByVal Value As String)

            mvarResAddress2 = Value
        End Set
    End Property

    Public Property ResAddress3() As String
        Get
            ResAddress3 = mvarResAddress3
        End Get
        Set(ByVal Value As String)

            mvarResAddress3 = Value
        End Set
    End Property

    Public Property ResCity() As String
        Get
            ResCity = mvarResCity
        End Get
        Set(ByVal Value As String)

            mvarResCity = Value
        End Set
    End Property

    Public Property ResPin() As String
        Get
            ResPin = mvarResPin
        End Get
        Set(ByVal Value As String)

            mvarResPin = Value
        End Set
    End Property

    Public Property ResPhone1() As String
        Get
            ResPhone1 = mvarResPhone1
        End Get
        Set(ByVal Value As String)

            mvarResPhone1 = Value
        End Set
    End Property

    Public Property ResPhone2() As String
        Get
            ResPhone2 = mvarResPhone2
        End Get
        Set(ByVal Value As String)

            mvarResPhone2 = Value
        End Set
    End Property

    Public Property ResFax() As String
        Get
            ResFax = mvarResFax
        End Get
        Set(ByVal Value As String)

            mvarResFax = Value
        End Set
    End Property

    Public Property Office() As String
        Get
            Office = mvarOffice
        End Get
        Set(ByVal Value As String)

            mvarOffice = Value
        End Set
    End Property

    Public Property Designation() As String
        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal Value As String)

            mvarDesignation = Value
        End Set
    End Property

    Public Property OfficeAddress1() As String
        Get
            OfficeAddress1 = mvarOfficeAddress1
        End Get
        Set(ByVal Value As String)

            mvarOfficeAddress1 = Value
        End Set
    End Property

    Public Property OfficeAddress2() As String
        Get
            OfficeAddress2 = mvarOfficeAddress2
        End Get
        Set(ByVal Value As String)

            mvarOfficeAddress2 = Value
        End Set
    End Property

    Public Property OfficeAddress3() As String
        Get
            OfficeAddress3 = mvarOfficeAddress3
        End Get
        Set(ByVal Value As String)

            mvarOfficeAddress3 = Value
        End Set
    End Property

    Public Property OffCity() As String
        Get
            OffCity = mvarOffCity
        End Get
        Set(ByVal Value As String)

            mvarOffCity = Value
        End Set
    End Property

    Public Property OffPin() As String
        Get
            OffPin = mvarOffPin
        End Get
        Set(ByVal Value As String)

            mvarOffPin = Value
        End Set
    End Property

    Public Property OffPhone1() As String
        Get
            OffPhone1 = mvarOffPhone1
        End Get
        Set(ByVal Value As String)

            mvarOffPhone1 = Value
        End Set
    End Property

    Public Property OffPhone2() As String
        Get
            OffPhone2 = mvarOffPhone2
        End Get
        Set(ByVal Value As String)

            mvarOffPhone2 = Value
        End Set
    End Property

    Public Property OffFax() As String
        Get
            OffFax = mvarOffFax
        End Get
        Set(ByVal Value As String)

            mvarOffFax = Value
        End Set
    End Property

    Public Property EmailID() As String
        Get
            EmailID = mvarEmailID
        End Get
        Set(ByVal Value As String)

            mvarEmailID = Value
        End Set
    End Property

    Public Property Web() As String
        Get
            Web = mvarWeb
        End Get
        Set(ByVal Value As String)

            mvarWeb = Value
        End Set
    End Property

    Public Property CellPhone() As String
        Get
            CellPhone = mvarCellPhone
        End Get
        Set(ByVal Value As String)

            mvarCellPhone = Value
        End Set
    End Property

    Public Property Membertype() As String
        Get
            Membertype = mvarMembertype
        End Get
        Set(ByVal Value As String)

            mvarMembertype = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer, while most of the code-like properties below are Short, so GroupNo takes values
    ''' above 32767 that those cannot.
    ''' </summary>
    Public Property GroupNo() As Integer
        Get
            GroupNo = mvarGroupNo
        End Get
        Set(ByVal Value As Integer)

            mvarGroupNo = Value
        End Set
    End Property

    Public Property PAN() As String
        Get
            PAN = mvarPAN
        End Get
        Set(ByVal Value As String)

            mvarPAN = Value
        End Set
    End Property

    Public Property BSRCode() As String
        Get
            BSRCode = mvarBSRCode
        End Get
        Set(ByVal Value As String)

            mvarBSRCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Decimal, so the value is stored exactly as given, with no rounding or scale applied here.
    ''' </summary>
    Public Property Limit() As Decimal
        Get
            Limit = mvarLimit
        End Get
        Set(ByVal Value As Decimal)

            mvarLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Short range is -32768 to 32767. Assigning an Integer such as 40000 through implicit
    ''' conversion throws OverflowException at the assignment. The same limit applies to every Short
    ''' property below.
    ''' </summary>
    Public Property Category() As Short
        Get
            Category = mvarCategory
        End Get
        Set(ByVal Value As Short)

            mvarCategory = Value
        End Set
    End Property

    Public Property Country() As Short
        Get
            Country = mvarCountry
        End Get
        Set(ByVal Value As Short)

            mvarCountry = Value
        End Set
    End Property

    Public Property Constitution() As Short
        Get
            Constitution = mvarConstitution
        End Get
        Set(ByVal Value As Short)

            mvarConstitution = Value
        End Set
    End Property

    Public Property NRI() As Short
        Get
            NRI = mvarNRI
        End Get
        Set(ByVal Value As Short)

            mvarNRI = Value
        End Set
    End Property

    Public Property Classification() As Short
        Get
            Classification = mvarClassification
        End Get
        Set(ByVal Value As Short)

            mvarClassification = Value
        End Set
    End Property

    Public Property Occupation() As Short
        Get
            Occupation = mvarOccupation
        End Get
        Set(ByVal Value As Short)

            mvarOccupation = Value
        End Set
    End Property

    Public Property Location() As Short
        Get
            Location = mvarLocation
        End Get
        Set(ByVal Value As Short)

            mvarLocation = Value
        End Set
    End Property

    Public Property Minor() As Short
        Get
            Minor = mvarMinor
        End Get
        Set(ByVal Value As Short)

            mvarMinor = Value
        End Set
    End Property

    Public Property Staff() As Short
        Get
            Staff = mvarStaff
        End Get
        Set(ByVal Value As Short)

            mvarStaff = Value
        End Set
    End Property

    Public Property ITCode() As Short
        Get
            ITCode = mvarITCode
        End Get
        Set(ByVal Value As Short)

            mvarITCode = Value
        End Set
    End Property

    Public Property Joint() As Short
        Get
            Joint = mvarJoint
        End Get
        Set(ByVal Value As Short)

            mvarJoint = Value
        End Set
    End Property

    Public Property PassportNumber() As String
        Get
            PassportNumber = mvarPassportNumber
        End Get
        Set(ByVal Value As String)

            mvarPassportNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Same Object typing as BirthDate: issue and expiry dates are not compared or validated, so an
    ''' expiry before the issue date is kept as given.
    ''' </summary>
    Public Property PassportIssueDate() As Object
        Get
            PassportIssueDate = mvarPassportIssueDate
        End Get
        Set(ByVal Value As Object)

            mvarPassportIssueDate = Value
        End Set
    End Property

    Public Property PassportExpiryDate() As Object
        Get
            PassportExpiryDate = mvarPassportExpiryDate
        End Get
        Set(ByVal Value As Object)

            mvarPassportExpiryDate = Value
        End Set
    End Property

    Public Property PassportIssuePlace() As String
        Get
            PassportIssuePlace = mvarPassportIssuePlace
        End Get
        Set(ByVal Value As String)

            mvarPassportIssuePlace = Value
        End Set
    End Property

    Public Property ContactPerson() As String
        Get
            ContactPerson = mvarContactPerson
        End Get
        Set(ByVal Value As String)

            mvarContactPerson = Value
        End Set
    End Property

    Public Property ContactAddress1() As String
        Get
            ContactAddress1 = mvarContactAddress1
        End Get
        Set(ByVal Value As String)

            mvarContactAddress1 = Value
        End Set
    End Property

    Public Property ContactAddress2() As String
        Get
            ContactAddress2 = mvarContactAddress2
        End Get
        Set(ByVal Value As String)

            mvarContactAddress2 = Value
        End Set
    End Property

    Public Property ContactAddress3() As String
        Get
            ContactAddress3 = mvarContactAddress3
        End Get
        Set(ByVal Value As String)

            mvarContactAddress3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing fields for the customer properties above. VB lets a property use a field declared
    ''' later in the class, so the order of these declarations has no effect.
    ''' </summary>
    Private mvarCustomerType As Short
    Private mvarTitle As String
    Private mvarName As String
    Private mvarShortName As String
    ''' <summary>
    ''' Object fields start as Nothing, not as a default date, so code reading them has to handle
    ''' Nothing.
    ''' </summary>
    Private mvarBirthDate As Object
    Private mvarAnniversaryDate As Object
    Private mvarSex As String
    Private mvarResAddress1 As String
    Private mvarResAddress2 As String
    Private mvarResAddress3 As String
    Private mvarResCity As String
    Private mvarResPin As String
    Private mvarResPhone1 As String
    Private mvarResPhone2 As String
    Private mvarResFax As String
    Private mvarOffice As String
    Private mvarDesignation As String
    Private mvarOfficeAddress1 As String
    Private mvarOfficeAddress2 As String
    Private mvarOfficeAddress3 As String
    Private mvarOffCity As String
    Private mvarOffPin As String
    Private mvarOffPhone1 As String
    Private mvarOffPhone2 As String
    Private mvarOffFax As String
    Private mvarEmailID As String
    Private mvarWeb As String
    Private mvarCellPhone As String
    Private mvarMembertype As String
    Private mvarGroupNo As Integer
    Private mvarPAN As String
    Private mvarBSRCode As String
    Private mvarLimit As Decimal
    Private mvarCategory As Short
    Private mvarCountry As Short
    Private mvarConstitution As Short
    Private mvarNRI As Short
    Private mvarClassification As Short
    Private mvarOccupation As Short
    Private mvarLocation As Short
    Private mvarMinor As Short
    Private mvarStaff As Short
    Private mvarITCode As Short
    Private mvarJoint As Short
    Private mvarPassportNumber As String
    Private mvarPassportIssueDate As Object
    Private mvarPassportExpiryDate As Object
    Private mvarPassportIssuePlace As String
    Private mvarContactPerson As String
    Private mvarContactAddress1 As String
    Private mvarContactAddress2 As String
    Private mvarContactAddress3 As String
    Private mvarContactCity As String
    Private mvarContactPin As String
    Private mvarContactPhoneNo As String
    Private mvarVIP As Short
    Private mvarStatus As Short
    Private mvarEnqTerminalAllowed As Short
    Private mvarEnqTerminalPassword As String
    Private mvarTeleBankingAllowed As Short
    Private mvarTeleBankingPassword As String
    Private mvarEBankAllowed As Short
    Private mvarEBankPassword As String
    Private mvarATMAllowed As Short
    Private mvarATMPassword As String
    Private mvarWAPAllowed As Short
    Private mvarWAPPassword As String
    Private mvarRATAllowed As Short
    Private mvarRATPassword As String
    Private mvarCreditCardAllowed As Short
    Private mvarCreditCardType As Short
    Private mvarCreditCardIssueBy As String
    Private mvarCreditCardExpiryDate As Object
    Private mvarLoginBranchCode As Integer
    Private mvarTDSGroup As Integer
    Private mvarModifyDate As Object
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarOpenDate As Object
    Private mvarIntGracePrd As Short
    Private mvarEmpID As String
    Private mvarRegistrationNo As String
    Private mvarRegistrationDate As Object
    Private mvarCreditGrade As Short
    Private mvarCapAdqCode As Short
    Private mvarGuardianCustNo As Integer
    Private mvarGuardianName As String
    Private mvarIsMember As Short
    Private mvarMemberNo As String
    Private mvarNoofShares As Integer
    Private mvarDeath As Short
    Private mvarDeathDate As Object
    Private mvarDeathCertRcd As Short
    Private mvarDeathRemarks As String
    Private mvarDeathInstrOpr As Integer
    Private mvarInsolvent As Short
    Private mvarInsolventDate As Object
    Private mvarInsolventInstrOpr As Integer
    Private mvarIsNPA As Short
    Private mvarNpaDate As Object
    Private mvarNPARevDate As Object
    Private mvarLicenceNo As String
    Private mvarIdentityNo As String
    Private mvarTDS As Short
    Private mvarTDSReason As String
    Private mvarStatementInd As Short
    Private mvarStatementFrq As Short
    Private mvarCorrEmail As String
    Private mvarCustomerTypeDescr As String
    Private mvarCapitalAdequacyDescr As String
    Private mvarCreditGradeDescr As String
    Private mvarCustomerBaseType As Short
    Private mvarReqdCapital As Decimal
    Private mvarAuthorityToOperate As Short
    Private mvarTotalValueOfShares As Decimal
    Private mvarShareCapitalPattern As Short
    Private mvarFundedCapital As Decimal
    Private mvarNonFundedCapital As Decimal
    Private mvarCustomerRemarks As String
    Private mvarCorrectionOpr As Integer
    Private mvarCorrectionSpr As Integer
    ''' <summary>
    ''' The only Boolean field in the class; it starts as False.
    ''' </summary>
    Private mvarIsEntryForAddressChg As Boolean
    Private mvarReligion As Short
    Private mvarCaste As Short
    Private mvarResCityCode As Short
    Private mvarCorrCityCode As Short
    Private mvarSeniorCitizen As Short
    Private mvarExRBICode As String
    Private mvarImRBICode As String
    Private mvarExpImpCode As String
    Private mvarPrefIBUserID As String
    ''' <summary>
    ''' Byte holds 0 to 255 only; assigning 256 or a negative value through implicit conversion
    ''' throws OverflowException.
    ''' </summary>
    Private mvarHighNetWrt As Byte
    ''' <summary>
    ''' Double keeps whole numbers exactly only up to 2^53, about 9.0e15. A value longer than 15 or
    ''' 16 digits stored here loses its low digits, and leading zeros are never kept.
    ''' </summary>
    Private mvarCellNo1 As Double
    Private mvarCellNo2 As Double
    Private mvarProvider1 As Integer
    Private mvarProvider2 As Integer
    Private mvarTransEmailID As String
    Private mvarNPACode As Integer
    Private mvarCustomerNameType As Short
    Private mvarMarital As Integer
    Private mvarRelationMinor As Integer
    Private mvarAnnualIncome As Decimal
    Private mvarElectroCard As String
    Private mvarCitizenId As String
    Private mvarFirmBranch As String
    Private mvarPlaceIncorporated As String
    Private mvarPlaceRegistration As String
    Private mvarMemorandumArticles As Short
    Private mvarSTaxRegistration As String
    Private mvarExciseTaxRegistration As String
    Private mvarDateOfRegistration As Object
    Private mvarManageBy As Integer
    Private mvarIsSeniorCitizen As Short
    Private mvarSeniorCitizenMarkDate As Object
    Private mvarCAMSCustNo As Integer
    Private mvarMajharaCode As Integer
    Private mvarIsBlackList As Short
    Private mvarGrandFather As String
    Private mvarFirstName As String
    Private mvarMiddleName As String
    Private mvarLastName As String
    Private mvarFirstNameLocal As String
    Private mvarMiddleNameLocal As String
    Private mvarLastNameLocal As String
    Private mvarResAdd1Local As String
    Private mvarResAdd2Local As String
    Private mvarResAdd3Local As String
    Private mvarResCityLocal As String
    Private mvarEducationQualification As Integer
    Private mvarHouse As Integer
    Private mvarVehicle As Integer
    Private mvarSalaried As Integer
    Private mvarMedicalInsurance As Short
    Private mvarCar As Short
    Private mvarTwoWheeler As Short
    Private mvarCellOn As Short
    Private mvarComputer As Short
    Private mvarForeignDetails As Short
    Private mvarFroeignDet1 As String
    Private mvarFroeignDet2 As String
    Private mvarFroeignDet3 As String
    Private mvarFinancialDetails As Short
    Private mvarAssets As Decimal
    Private mvarLiabilities As Decimal
    Private mvarTurnover As Decimal
    Private mvarEmpOfficeAdd1 As String
    Private mvarEmpOfficeAdd2 As String
    Private mvarEmpOfficeAdd3 As String
    Private mvarEmpOfficeCity As Integer
    Private mvarEmpOfficePincode As String
    Private mvarFatherName As String
    Private mvarPlaceOfBrith As String
    Private mvarEmployerName As String
    Private mvarEmployerPosition As String
    Private mvarEmployerAdd1 As String
    Private mvarEmployerAdd2 As String
    Private mvarEmployerAdd3 As String
    Private mvarEmployerContactNo As String
    Private mvarRelatedtoBankStaff As Short
    Private mvarStaffName As String
    Private mvarPanNoChangeTinNo As String
    Private mvarPrniciplePlaceOfOper As String
    Private mvarDocReceOfArticleifIncor As Short
    Private mvarNatureOfBusiness As String
    Private mvarOwnerOfBusiness As String
    Private mvarOwnerShipType As String
    Private mvarBoardResoluAuthoOpenOfAc As Short
    Private mvarLetterofRefeNoofMini As String
    Private mvarAuthoAgencyType As String
    Private mvarAuthoAgencyDate As Object
    Private mvarAuthoAgencyNo As String
    Private mvarRemType As Short
    Private mvarRemarks As String
    Private mvarRelation As String
    Private mvarBirthDateNomi As Object
    Private mvarPercentage As Decimal
    Private mvarLandDevelopBank As Integer
    ''' <summary>
    ''' The Vis fields start here. Each pairs with a field above of the same name without the
    ''' suffix, and most are Short even when their partner is Integer, String or Decimal, as
    ''' LandDevelopBank is Integer.
    ''' </summary>
    Private mvarLandDevelopBankVis As Short
    Private mvarCustomerTypeVis As Short
    Private mvarTitleVis As Short
    Private mvarNameVis As Short
    Private mvarShortNameVis As Short
    Private mvarBirthDateVis As Short
    Private mvarAnniversaryDateVis As Short
    Private mvarSexVis As Short
    Private mvarResAddress1Vis As Short
    Private mvarResAddress2Vis As Short
    Private mvarResAddress3Vis As Short
    Private mvarResCityVis As Short
    Private mvarResPinVis As Short
    Private mvarResPhone1Vis As Short
    Private mvarResPhone2Vis As Short
    Private mvarResFaxVis As Short
    Private mvarOfficeVis As Short
    Private mvarDesignationVis As Short
    Private mvarOfficeAddress1Vis As Short
    Private mvarOfficeAddress2Vis As Short
    Private mvarOfficeAddress3Vis As Short
    Private mvarOffCityVis As Short
    Private mvarOffPinVis As Short
    Private mvarOffPhone1Vis As Short
    Private mvarOffPhone2Vis As Short
    Private mvarOffFaxVis As Short
    Private mvarEmailIDVis As Short
    Private mvarWebVis As Short
    Private mvarCellPhoneVis As Short
    Private mvarMembertypeVis As Short
    Private mvarGroupNoVis As Short
    Private mvarPANVis As Short
    Private mvarBSRCodeVis As Short
    Private mvarLimitVis As Short
    Private mvarCategoryVis As Short
    Private mvarCountryVis As Short
    Private mvarConstitutionVis As Short
    Private mvarNRIVis As Short
    Private mvarClassificationVis As Short
    Private mvarOccupationVis As Short
    Private mvarLocationVis As Short
    Private mvarMinorVis As Short
    Private mvarStaffVis As Short
    Private mvarITCodeVis As Short
    Private mvarJointVis As Short
    Private mvarPassportNumberVis As Short
    Private mvarPassportIssueDateVis As Short
    Private mvarPassportExpiryDateVis As Short
    Private mvarPassportIssuePlaceVis As Short
    Private mvarContactPersonVis As Short
    Private mvarContactAddress1Vis As Short
    Private mvarContactAddress2Vis As Short
    Private mvarContactAddress3Vis As Short
    Private mvarContactCityVis As Short
    Private mvarContactPinVis As Short
    Private mvarContactPhoneNoVis As Short
    Private mvarVIPVis As Short
    Private mvarStatusVis As Short
    Private mvarEnqTerminalAllowedVis As Short
    Private mvarEnqTerminalPasswordVis As Short
    Private mvarTeleBankingAllowedVis As Short
    Private mvarTeleBankingPasswordVis As Short
    Private mvarEBankAllowedVis As Short
    Private mvarEBankPasswordVis As Short
    Private mvarATMAllowedVis As Short
    Private mvarATMPasswordVis As Short
    Private mvarWAPAllowedVis As Short
    Private mvarWAPPasswordVis As Short
    Private mvarRATAllowedVis As Short
    Private mvarRATPasswordVis As Short
    Private mvarCreditCardAllowedVis As Short
    Private mvarCreditCardTypeVis As Short
    Private mvarCreditCardIssueByVis As Short
    Private mvarCreditCardExpiryDateVis As Short
    Private mvarLoginBranchCodeVis As Short
    Private mvarTDSGroupVis As Short
    Private mvarModifyDateVis As Short
    Private mvarOperatorVis As Short
    Private mvarSupervisorVis As Short
    Private mvarAuthorisedVis As Short
    Private mvarOpenDateVis As Short
    Private mvarIntGracePrdVis As Short
    Private mvarEmpIDVis As Short
    Private mvarRegistrationNoVis As Short
    Private mvarRegistrationDateVis As Short
    Private mvarCreditGradeVis As Short
    Private mvarCapAdqCodeVis As Short
    Private mvarGuardianCustNoVis As Short
    Private mvarGuardianNameVis As Short
    Private mvarIsMemberVis As Short
    Private mvarMemberNoVis As Short
    Private mvarNoofSharesVis As Short
    Private mvarDeathVis As Short
    Private mvarDeathDateVis As Short
    Private mvarDeathCertRcdVis As Short
    Private mvarDeathRemarksVis As Short
    Private mvarDeathInstrOprVis As Short
    Private mvarInsolventVis As Short
    Private mvarInsolventDateVis As Short
    Private mvarInsolventInstrOprVis As Short
    Private mvarIsNPAVis As Short
    Private mvarNpaDateVis As Short
    Private mvarNPARevDateVis As Short
    Private mvarLicenceNoVis As Short
    Private mvarIdentityNoVis As Short
    Private mvarTDSVis As Short
    Private mvarTDSReasonVis As Short
    Private mvarStatementIndVis As Short
    Private mvarStatementFrqVis As Short
    Private mvarCorrEmailVis As Short
    Private mvarCustomerTypeDescrVis As Short
    Private mvarCapitalAdequacyDescrVis As Short
    Private mvarCreditGradeDescrVis As Short
    Private mvarCustomerBaseTypeVis As Short
    Private mvarReqdCapitalVis As Short
    Private mvarAuthorityToOperateVis As Short
    Private mvarTotalValueOfSharesVis As Short
    Private mvarShareCapitalPatternVis As Short
    Private mvarFundedCapitalVis As Short
    Private mvarNonFundedCapitalVis As Short
    Private mvarCustomerRemarksVis As Short
    Private mvarCorrectionOprVis As Short
    Private mvarCorrectionSprVis As Short
    Private mvarIsEntryForAddressChgVis As Short
    Private mvarReligionVis As Short
    Private mvarCasteVis As Short
    Private mvarResCityCodeVis As Short
    Private mvarCorrCityCodeVis As Short
    Private mvarSeniorCitizenVis As Short
    Private mvarExRBICodeVis As Short
    Private mvarImRBICodeVis As Short
    Private mvarExpImpCodeVis As Short
    Private mvarPrefIBUserIDVis As Short
    ''' <summary>
    ''' Unlike the other Vis fields, these three take their partner's type: Byte for
    ''' mvarHighNetWrtVis and Double for mvarCellNo1Vis and mvarCellNo2Vis, so code that sets Vis
    ''' fields as Short must convert for these three.
    ''' </summary>
    Private mvarHighNetWrtVis As Byte
    Private mvarCellNo1Vis As Double
    Private mvarCellNo2Vis As Double
    Private mvarProvider1Vis As Short
    Private mvarProvider2Vis As Short
    Private mvarTransEmailIDVis As Short
    Private mvarNPACodeVis As Short
    Private mvarCustomerNameTypeVis As Short
    Private mvarMaritalVis As Short
    Private mvarRelationMinorVis As Short
    Private mvarAnnualIncomeVis As Short
    Private mvarElectroCardVis As Short
    Private mvarCitizenIdVis As Short
    Private mvarFirmBranchVis As Short
    Private mvarPlaceIncorporatedVis As Short
    Private mvarPlaceRegistrationVis As Short
    Private mvarMemorandumArticlesVis As Short
    Private mvarSTaxRegistrationVis As Short
    Private mvarExciseTaxRegistrationVis As Short
    Private mvarDateOfRegistrationVis As Short
    Private mvarManageByVis As Short
    Private mvarIsSeniorCitizenVis As Short
    Private mvarSeniorCitizenMarkDateVis As Short
    Private mvarCAMSCustNoVis As Short
    Private mvarMajharaCodeVis As Short
    Private mvarIsBlackListVis As Short
    Private mvarGrandFatherVis As Short
    Private mvarFirstNameVis As Short
    Private mvarMiddleNameVis As Short
    Private mvarLastNameVis As Short
    Private mvarFirstNameLocalVis As Short
    Private mvarMiddleNameLocalVis As Short
    Private mvarLastNameLocalVis As Short
    Private mvarResAdd1LocalVis As Short
    Private mvarResAdd2LocalVis As Short
    Private mvarResAdd3LocalVis As Short
    Private mvarResCityLocalVis As Short
    Private mvarEducationQualificationVis As Short
    Private mvarHouseVis As Short
    Private mvarVehicleVis As Short
    Private mvarSalariedVis As Short
    Private mvarMedicalInsuranceVis As Short
    Private mvarCarVis As Short
    Private mvarTwoWheelerVis As Short
    Private mvarCellOnVis As Short
    Private mvarComputerVis As Short
    Private mvarForeignDetailsVis As Short
    Private mvarFroeignDet1Vis As Short
    Private mvarFroeignDet2Vis As Short
    Private mvarFroeignDet3Vis As Short
    Private mvarFinancialDetailsVis As Short
    Private mvarAssetsVis As Short
    Private mvarLiabilitiesVis As Short
    Private mvarTurnoverVis As Short
    Private mvarEmpOfficeAdd1Vis As Short
    Private mvarEmpOfficeAdd2Vis As Short
    Private mvarEmpOfficeAdd3Vis As Short
    Private mvarEmpOfficeCityVis As Short
    Private mvarEmpOfficePincodeVis As Short
    Private mvarFatherNameVis As Short
    Private mvarPlaceOfBrithVis As Short
    Private mvarEmployerNameVis As Short
    Private mvarEmployerPositionVis As Short
    Private mvarEmployerAdd1Vis As Short
    Private mvarEmployerAdd2Vis As Short
    Private mvarEmployerAdd3Vis As Short
    Private mvarEmployerContactNoVis As Short
    Private mvarRelatedtoBankStaffVis As Short
    Private mvarStaffNameVis As Short
    Private mvarPanNoChangeTinNoVis As Short
    Private mvarPrniciplePlaceOfOperVis As Short
    Private mvarDocReceOfArticleifIncorVis As Short
    Private mvarNatureOfBusinessVis As Short
    Private mvarOwnerOfBusinessVis As Short
    Private mvarOwnerShipTypeVis As Short
    Private mvarBoardResoluAuthoOpenOfAcVis As Short
    Private mvarLetterofRefeNoofMiniVis As Short
    Private mvarAuthoAgencyTypeVis As Short
    Private mvarAuthoAgencyDateVis As Short
    Private mvarAuthoAgencyNoVis As Short
    Private mvarRemTypeVis As Short
    Private mvarRemarksVis As Short
    Private mvarRelationVis As Short
    Private mvarBirthDateNomiVis As Short
    ''' <summary>
    ''' Last Vis field. It stays Short even though mvarPercentage is Decimal, so it holds a
    ''' flag-sized integer, not a percentage value.
    ''' </summary>
    Private mvarPercentageVis As Short
End Class
