' Holds one account-opening, loan or card request as a set of properties, loads it from and saves
' it to a single-row DataTable through dAccountOpenRequest, and checks it before saving. GetRecord
' fills the shared table rsMain and copies row 0 into the properties with FillProperties.
' InsertUpdateRecord copies the properties back with FillRs and hands the whole table to the data
' layer. Database nulls become 0 or "" on load, and 0 or "" become DBNull on save, so a stored
' zero or empty string reads back as null. IsValid applies a different set of required-field rules
' for each RequestType and reports the first failure in ErrorStr.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Business object for one request row; callers set or load the properties, call IsValid, then call
''' InsertUpdateRecord.
''' </summary>
Public Class bAccountOpenRequest
    Inherits BusinessCommon

#Region "Variables and Properties"
    ''' <summary>
    ''' Record key; a value of 0 is written to the table as DBNull by FillRs, and after a save it is
    ''' replaced by whatever the data layer leaves in row 0.
    ''' </summary>
    Private mvarCode As Integer
    ''' <summary>
    ''' IsValid accepts only values from 5 to 15 that also appear in one of its Select Case
    ''' branches; a null column loads as 0, which fails the range check.
    ''' </summary>
    Private mvarRequestType As eRequestID
    Private mvarTitle As String
    Private mvarFirstName As String
    Private mvarLastName As String
    Private mvarBirthDate As Date
    ''' <summary>
    ''' Zero is treated as "not given": FillRs stores it as DBNull, and the personal-loan branches
    ''' of IsValid reject values of 0 or below.
    ''' </summary>
    Private mvarYearsResident As Short
    Private mvarResAddress As String
    ''' <summary>
    ''' Numeric city key; 0 means no city, and only the Home_Loan rule lets OtherCityName stand in
    ''' for it.
    ''' </summary>
    Private mvarResCity As Short
    Private mvarResPin As String
    Private mvarExistingCustomer As Short
    Private mvarEmail As String
    Private mvarResPhone As String
    Private mvarOfficePhone As String
    Private mvarOccupation As Short
    Private mvarCompanyName As String
    Private mvarYearsEmployment As Short
    Private mvarDesignation As String
    Private mvarMobile As String
    Private mvarExistingCardHeld As Short
    ''' <summary>
    ''' Only the Credit_Card rule requires this to be above zero; a 0 is saved as DBNull.
    ''' </summary>
    Private mvarMaxCardLimit As Decimal
    Private mvarLICPolicy As Short
    Private mvarBranch As Integer
    ''' <summary>
    ''' GrossIncome and NetIncome are Decimal, and IsValid rejects zero and negative values where
    ''' they are required, so -1 fails the same way as 0.
    ''' </summary>
    Private mvarGrossIncome As Decimal
    Private mvarNetIncome As Decimal
    Private mvarLoanAmount As Decimal
    Private mvarTenure As Short
    Private mvarPropertyIdentified As Short
    Private mvarPaymentTrack As Short
    Private mvarRepaymentTrack As Short
    Private mvarBrandName As String
    Private mvarOtherCityName As String
    ''' <summary>
    ''' Set to Now by InsertUpdateRecord on every insert, which overrides any value a caller
    ''' assigned beforehand.
    ''' </summary>
    Private mvarReceiveDate As Date
    ''' <summary>
    ''' Required for every request type; IsValid checks it before any type-specific rule.
    ''' </summary>
    Private mvarCurrencyCode As String

    ''' <summary>
    ''' Message from the first rule IsValid finds broken; IsValid writes it only on failure, so read
    ''' it only after IsValid returns False.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Each property below only stores and returns its mvar field with no checking; all validation
    ''' lives in IsValid.
    ''' </summary>
    Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property
    Property RequestType() As eRequestID
        Get
            RequestType = mvarRequestType
        End Get
        Set(ByVal Value As eRequestID)
            mvarRequestType = Value
        End Set
    End Property
    Property Title() As String
        Get
            Title = mvarTitle
        End Get
        Set(ByVal Value As String)
            mvarTitle = Value
        End Set
    End Property
    Property FirstName() As String
        Get
            FirstName = mvarFirstName
        End Get
        Set(ByVal Value As String)
            mvarFirstName = Value
        End Set
    End Property
    Property LastName() As String
        Get
            LastName = mvarLastName
        End Get
        Set(ByVal Value As String)
            mvarLastName = Value
        End Set
    End Property
    Property BirthDate() As Date
        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal Value As Date)
            mvarBirthDate = Value
        End Set
    End Property
    Property YearsResident() As Short
        Get
            YearsResident = mvarYearsResident
        End Get
        Set(ByVal Value As Short)
            mvarYearsResident = Value
        End Set
    End Property
    Property ResAddress() As String
        Get
            ResAddress = mvarResAddress
        End Get
        Set(ByVal Value As String)
            mvarResAddress = Value
        End Set
    End Property
    Property ResCity() As Short
        Get
            ResCity = mvarResCity
        End Get
        Set(ByVal Value As Short)
            mvarResCity = Value
        End Set
    End Property
    Property ResPin() As String
        Get
            ResPin = mvarResPin
        End Get
        Set(ByVal Value As String)
            mvarResPin = Value
        End Set
    End Property
    Property ExistingCustomer() As Short
        Get
            ExistingCustomer = mvarExistingCustomer
        End Get
        Set(ByVal Value As Short)
            mvarExistingCustomer = Value
        End Set
    End Property
    Property Email() As String
        Get
            Email = mvarEmail
        End Get
        Set(ByVal Value As String)
            mvarEmail = Value
        End Set
    End Property
    Property ResPhone() As String
        Get
            ResPhone = mvarResPhone
        End Get
        Set(ByVal Value As String)
            mvarResPhone = Value
        End Set
    End Property
    Property OfficePhone() As String
        Get
            OfficePhone = mvarOfficePhone
        End Get
        Set(ByVal Value As String)
            mvarOfficePhone = Value
        End Set
    End Property
    Property Occupation() As Short
        Get
            Occupation = mvarOccupation
        End Get
        Set(ByVal Value As Short)
            mvarOccupation = Value
        End Set
    End Property
    Property CompanyName() As String
        Get
            CompanyName = mvarCompanyName
        End Get
        Set(ByVal Value As String)
            mvarCompanyName = Value
        End Set
    End Property
    Property YearsEmployment() As Short
        Get
            YearsEmployment = mvarYearsEmployment
        End Get
        Set(ByVal Value As Short)
            mvarYearsEmployment = Value
        End Set
    End Property
    Property Designation() As String
        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal Value As String)
            mvarDesignation = Value
        End Set
    End Property
    Property Mobile() As String
        Get
            Mobile = mvarMobile
        End Get
        Set(ByVal Value As String)
            mvarMobile = Value
        End Set
    End Property
    Property ExistingCardHeld() As Short
        Get
            ExistingCardHeld = mvarExistingCardHeld
        End Get
        Set(ByVal Value As Short)
            mvarExistingCardHeld = Value
        End Set
    End Property
    Property MaxCardLimit() As Decimal
        Get
            MaxCardLimit = mvarMaxCardLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxCardLimit = Value
        End Set
    End Property
    Property LICPolicy() As Short
        Get
            LICPolicy = mvarLICPolicy
        End Get
        Set(ByVal Value As Short)
            mvarLICPolicy = Value
        End Set
    End Property
    Property Branch() As Integer
        Get
            Branch = mvarBranch
        End Get
        Set(ByVal Value As Integer)
            mvarBranch = Value
        End Set
    End Property
    Property GrossIncome() As Decimal
        Get
            GrossIncome = mvarGrossIncome
        End Get
        Set(ByVal Value As Decimal)
            mvarGrossIncome = Value
        End Set
    End Property
    Property NetIncome() As Decimal
        Get
            NetIncome = mvarNetIncome
        End Get
        Set(ByVal Value As Decimal)
            mvarNetIncome = Value
        End Set
    End Property
    Property LoanAmount() As Decimal
        Get
            LoanAmount = mvarLoanAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanAmount = Value
        End Set
    End Property
    Property Tenure() As Short
        Get
            Tenure = mvarTenure
        End Get
        Set(ByVal Value As Short)
            mvarTenure = Value
        End Set
    End Property
    Property PropertyIdentified() As Short
        Get
            PropertyIdentified = mvarPropertyIdentified
        End Get
        Set(ByVal Value As Short)
            mvarPropertyIdentified = Value
        End Set
    End Property
    Property PaymentTrack() As Short
        Get
            PaymentTrack = mvarPaymentTrack
        End Get
        Set(ByVal Value As Short)
            mvarPaymentTrack = Value
        End Set
    End Property
    Property RepaymentTrack() As Short
        Get
            RepaymentTrack = mvarRepaymentTrack
        End Get
        Set(ByVal Value As Short)
            mvarRepaymentTrack = Value
        End Set
    End Property
    Property BrandName() As String
        Get
            BrandName = mvarBrandName
        End Get
        Set(ByVal Value As String)
            mvarBrandName = Value
        End Set
    End Property
    Property OtherCityName() As String
        Get
            OtherCityName = mvarOtherCityName
        End Get
        Set(ByVal Value As String)
            mvarOtherCityName = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from the table through GetDateFromDB and written back through GetDateForDB, like
    ''' BirthDate, rather than through the IIf null mapping.
    ''' </summary>
    Property ReceiveDate() As Date
        Get
            ReceiveDate = mvarReceiveDate
        End Get
        Set(ByVal Value As Date)
            mvarReceiveDate = Value
        End Set
    End Property
    Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Shared table between GetRecord, FillProperties, FillRs and InsertUpdateRecord; only Rows(0)
    ''' is ever read or written, so it holds a single request.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Passed to LANVOVEXError so rethrown exceptions name this class along with the method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountOpenRequest"

    ''' <summary>
    ''' Requires rsMain to hold at least one row; GetRecord calls this only after checking the row
    ''' count. Each IIf evaluates both of its branches, and with Option Strict Off the Object result
    ''' converts implicitly to the property's Short, Integer, Decimal or String type.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
            ' A null request type becomes 0, which IsValid then rejects as out of range.
            RequestType = IIf(IsDBNull(.Rows(0).Item("RequestType")), 0, .Rows(0).Item("RequestType"))
            Title = IIf(IsDBNull(.Rows(0).Item("Title")), "", .Rows(0).Item("Title"))
            FirstName = IIf(IsDBNull(.Rows(0).Item("FirstName")), "", .Rows(0).Item("FirstName"))
            LastName = IIf(IsDBNull(.Rows(0).Item("LastName")), "", .Rows(0).Item("LastName"))
            ' Dates go through GetDateFromDB instead of IIf, so a null date takes whatever value
            ' that helper returns, and IsDateNull in IsValid is the matching test for it.
            BirthDate = GetDateFromDB(.Rows(0).Item("BirthDate"))
            YearsResident = IIf(IsDBNull(.Rows(0).Item("YearsResident")), 0, .Rows(0).Item("YearsResident"))
            ResAddress = IIf(IsDBNull(.Rows(0).Item("ResAddress")), "", .Rows(0).Item("ResAddress"))
            ResCity = IIf(IsDBNull(.Rows(0).Item("ResCity")), 0, .Rows(0).Item("ResCity"))
            ResPin = IIf(IsDBNull(.Rows(0).Item("ResPin")), "", .Rows(0).Item("ResPin"))
            ExistingCustomer = IIf(IsDBNull(.Rows(0).Item("ExistingCustomer")), 0, .Rows(0).Item("ExistingCustomer"))
            Email = IIf(IsDBNull(.Rows(0).Item("Email")), "", .Rows(0).Item("Email"))
            ResPhone = IIf(IsDBNull(.Rows(0).Item("ResPhone")), "", .Rows(0).Item("ResPhone"))
            OfficePhone = IIf(IsDBNull(.Rows(0).Item("OfficePhone")), "", .Rows(0).Item("OfficePhone"))
            Occupation = IIf(IsDBNull(.Rows(0).Item("Occupation")), 0, .Rows(0).Item("Occupation"))
            CompanyName = IIf(IsDBNull(.Rows(0).Item("CompanyName")), "", .Rows(0).Item("CompanyName"))
            YearsEmployment = IIf(IsDBNull(.Rows(0).Item("YearsEmployment")), 0, .Rows(0).Item("YearsEmployment"))
            Designation = IIf(IsDBNull(.Rows(0).Item("Designation")), "", .Rows(0).Item("Designation"))
            Mobile = IIf(IsDBNull(.Rows(0).Item("Mobile")), "", .Rows(0).Item("Mobile"))
            ExistingCardHeld = IIf(IsDBNull(.Rows(0).Item("ExistingCardHeld")), 0, .Rows(0).Item("ExistingCardHeld"))
            ' Example: a null MaxCardLimit loads as 0, and saving it again through FillRs turns
            ' the 0 back into DBNull.
            MaxCardLimit = IIf(IsDBNull(.Rows(0).Item("MaxCardLimit")), 0, .Rows(0).Item("MaxCardLimit"))
            LICPolicy = IIf(IsDBNull(.Rows(0).Item("LICPolicy")), 0, .Rows(0).Item("LICPolicy"))
            Branch = IIf(IsDBNull(.Rows(0).Item("Branch")), 0, .Rows(0).Item("Branch"))
            GrossIncome = IIf(IsDBNull(.Rows(0).Item("GrossIncome")), 0, .Rows(0).Item("GrossIncome"))
            NetIncome = IIf(IsDBNull(.Rows(0).Item("NetIncome")), 0, .Rows(0).Item("NetIncome"))
            LoanAmount = IIf(IsDBNull(.Rows(0).Item("LoanAmount")), 0, .Rows(0).Item("LoanAmount"))
            Tenure = IIf(IsDBNull(.Rows(0).Item("Tenure")), 0, .Rows(0).Item("Tenure"))
            PropertyIdentified = IIf(IsDBNull(.Rows(0).Item("PropertyIdentified")), 0, .Rows(0).Item("PropertyIdentified"))
            PaymentTrack = IIf(IsDBNull(.Rows(0).Item("PaymentTrack")), 0, .Rows(0).Item("PaymentTrack"))
            RepaymentTrack = IIf(IsDBNull(.Rows(0).Item("RepaymentTrack")), 0, .Rows(0).Item("RepaymentTrack"))
            BrandName = IIf(IsDBNull(.Rows(0).Item("BrandName")), "", .Rows(0).Item("BrandName"))
            OtherCityName = IIf(IsDBNull(.Rows(0).Item("OtherCityName")), "", .Rows(0).Item("OtherCityName"))
            ReceiveDate = GetDateFromDB(.Rows(0).Item("ReceiveDate"))
            CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
        End With
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: each 0 number or "" string is written as DBNull, so "not filled
    ''' in" and "zero" cannot be told apart in the database. It always writes Rows(0), so on insert
    ''' the newly added row must be the table's first row.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            ' On insert Code is still 0 here, so the key column goes to the data layer as DBNull.
            .Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
            .Rows(0).Item("RequestType") = IIf(RequestType = 0, DBNull.Value, RequestType)
            .Rows(0).Item("Title") = IIf(Title = "", DBNull.Value, Title)
            .Rows(0).Item("FirstName") = IIf(FirstName = "", DBNull.Value, FirstName)
            .Rows(0).Item("LastName") = IIf(LastName = "", DBNull.Value, LastName)
            ' Dates use GetDateForDB rather than the 0/"" test, so an unset date is converted by
            ' that helper.
            .Rows(0).Item("BirthDate") = GetDateForDB(BirthDate)
            .Rows(0).Item("YearsResident") = IIf(YearsResident = 0, DBNull.Value, YearsResident)
            .Rows(0).Item("ResAddress") = IIf(ResAddress = "", DBNull.Value, ResAddress)
            .Rows(0).Item("ResCity") = IIf(ResCity = 0, DBNull.Value, ResCity)
            .Rows(0).Item("ResPin") = IIf(ResPin = "", DBNull.Value, ResPin)
            .Rows(0).Item("ExistingCustomer") = IIf(ExistingCustomer = 0, DBNull.Value, ExistingCustomer)
            .Rows(0).Item("Email") = IIf(Email = "", DBNull.Value, Email)
            .Rows(0).Item("ResPhone") = IIf(ResPhone = "", DBNull.Value, ResPhone)
            .Rows(0).Item("OfficePhone") = IIf(OfficePhone = "", DBNull.Value, OfficePhone)
            .Rows(0).Item("Occupation") = IIf(Occupation = 0, DBNull.Value, Occupation)
            .Rows(0).Item("CompanyName") = IIf(CompanyName = "", DBNull.Value, CompanyName)
            .Rows(0).Item("YearsEmployment") = IIf(YearsEmployment = 0, DBNull.Value, YearsEmployment)
            .Rows(0).Item("Designation") = IIf(Designation = "", DBNull.Value, Designation)
            .Rows(0).Item("Mobile") = IIf(Mobile = "", DBNull.Value, Mobile)
            .Rows(0).Item("ExistingCardHeld") = IIf(ExistingCardHeld = 0, DBNull.Value, ExistingCardHeld)
            ' Example: MaxCardLimit = 25000 is stored as 25000, while MaxCardLimit = 0 is stored
            ' as DBNull.
            .Rows(0).Item("MaxCardLimit") = IIf(MaxCardLimit = 0, DBNull.Value, MaxCardLimit)
            .Rows(0).Item("LICPolicy") = IIf(LICPolicy = 0, DBNull.Value, LICPolicy)
            .Rows(0).Item("Branch") = IIf(Branch = 0, DBNull.Value, Branch)
            .Rows(0).Item("GrossIncome") = IIf(GrossIncome = 0, DBNull.Value, GrossIncome)
            .Rows(0).Item("NetIncome") = IIf(NetIncome = 0, DBNull.Value, NetIncome)
            .Rows(0).Item("LoanAmount") = IIf(LoanAmount = 0, DBNull.Value, LoanAmount)
            .Rows(0).Item("Tenure") = IIf(Tenure = 0, DBNull.Value, Tenure)
            .Rows(0).Item("PropertyIdentified") = IIf(PropertyIdentified = 0, DBNull.Value, PropertyIdentified)
            .Rows(0).Item("PaymentTrack") = IIf(PaymentTrack = 0, DBNull.Value, PaymentTrack)
            .Rows(0).Item("RepaymentTrack") = IIf(RepaymentTrack = 0, DBNull.Value, RepaymentTrack)
            .Rows(0).Item("BrandName") = IIf(BrandName = "", DBNull.Value, BrandName)
            .Rows(0).Item("OtherCityName") = IIf(OtherCityName = "", DBNull.Value, OtherCityName)
            .Rows(0).Item("ReceiveDate") = GetDateForDB(ReceiveDate)
            ' Last column copied; the column names here must match the ones FillProperties reads,
            ' or the round trip loses data.
            .Rows(0).Item("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back at least one row; otherwise the function
    ''' keeps its default of False. rsMain is replaced either way, so later saves work against this
    ''' table.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try
            Dim DataAccessObj As New dAccountOpenRequest
            ' The table is kept in rsMain even when empty, because InsertUpdateRecord calls
            ' GetRecord(0) to get a table to add a new row to.
            rsMain = DataAccessObj.GetRecord(pCode)
            'nullify the DataAccessObj object
            DataAccessObj = Nothing
            ' With zero rows the properties are not touched, so they keep whatever values they
            ' held before the call.
            If (rsMain.Rows.Count <> 0) Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            ' Any failure, including one from the data layer, is wrapped by LANVOVEXError with
            ' this method and module name and rethrown, so callers see an exception and not a
            ' False result.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. Insert always fetches a fresh table and adds a row, while
    ''' update writes into Rows(0) of the table left by an earlier GetRecord(pCode). UpdateMode is
    ''' passed ByRef, but this method only reads it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim DataAccessObj As New dAccountOpenRequest

            Dim r As DataRow
            Dim ret As Boolean
            'get the record set if not there
            If (rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert) Then
                GetRecord(0)
            End If
            ' The insert path relies on GetRecord(0) returning no rows, so the row added here
            ' becomes Rows(0), the row that FillRs and the Code read-back use.
            If (UpdateMode = DataUpdateEnum.Insert) Then
                r = rsMain.NewRow
                rsMain.Rows.Add(r)
                ' ReceiveDate must be set before FillRs so the insert time is copied into the row.
                ReceiveDate = Now
            Else
                ' Update path: row 0 must already hold the record loaded by GetRecord, otherwise
                ' there is no row to overwrite.
                r = rsMain.Rows(0)
            End If
            ' Copies every property into row 0 after the new row exists or the old one is chosen;
            ' running it earlier would write into the wrong row or an empty table.
            FillRs()
            ' The whole table goes to the data layer, which performs the actual insert or update
            ' and returns the success flag passed back to the caller.
            ret = DataAccessObj.InsertUpdateRecord(rsMain)
            ' Reads the key back from row 0 after the save, so after an insert Code holds the
            ' value the data layer put into the row.
            Me.Code = rsMain.Rows(0).Item("Code")
            'nullify the DataAccessObj object
            DataAccessObj = Nothing
            InsertUpdateRecord = ret
        Catch ex As Exception
            ' Errors are wrapped and rethrown as in GetRecord, with this method's name.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when every rule for the request's type passes; it stops at the first
    ''' broken rule, so the order of the checks decides which message ErrorStr shows.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ' General range check first; a value inside 5 to 15 that no Case below lists still
            ' fails later in Case Else with the same message.
            If RequestType < 5 OrElse RequestType > 15 Then
                ErrorStr = "Request Type is Wrong"
                Return False
            End If
            ' Currency is checked for every type before the type-specific rules, so a request
            ' missing both a currency and a name reports the currency first.
            If CurrencyCode = "" Then
                ErrorStr = "Currency Code is Wrong"
                Return False
            End If

            ' Bank parameters are loaded for every type that gets this far, but only the branches
            ' that check BirthDate read WorkingDate, which acts as the current date for the check.
            Dim BusinessObj As New bBankParameters
            'get the current date to compare
            BusinessObj.GetRecord()

            ' Each Case lists its own required fields; a field is required only for the types
            ' whose branch checks it.
            Select Case RequestType
                ' These five types share one rule set: name, full residential address with pin and
                ' city, email, mobile and branch.
                Case eRequestID.Maruti_Vehicle_Loan, eRequestID.Maruti_Automobile_Loan, eRequestID.Dealer_OEM_Solutions, _
                     eRequestID.Customer_Grievance, eRequestID.Open_New_Account
                    If Title = "" Then
                        ErrorStr = "Title is Wrong"
                        Return False
                    End If
                    If FirstName = "" Then
                        ErrorStr = "First Name is Wrong"
                        Return False
                    End If
                    If LastName = "" Then
                        ErrorStr = "Last Name is Wrong"
                        Return False
                    End If
                    If ResAddress = "" Then
                        ErrorStr = "Address is Wrong"
                        Return False
                    End If
                    If ResPin = "" Then
                        ErrorStr = "Pincode is Wrong"
                        Return False
                    End If
                    If ResCity = 0 Then
                        ErrorStr = "City is Wrong"
                        Return False
                    End If
                    If Email = "" Then
                        ErrorStr = "Email ID is Wrong"
                        Return False
                    End If
                    If Mobile = "" Then
                        ErrorStr = "Mobile Number is Wrong"
                        Return False
                    End If
                    If Branch = 0 Then
                        ErrorStr = "Branch is Wrong"
                        Return False
                    End If
                    ' Open_New_Account is the only type in this group that also needs positive
                    ' gross and net income.
                    If RequestType = eRequestID.Open_New_Account Then
                        If GrossIncome <= 0 Then
                            ErrorStr = "Gross Income is Wrong"
                            Return False
                        End If
                        If NetIncome <= 0 Then
                            ErrorStr = "Net Income is Wrong"
                            Return False
                        End If
                    End If

                ' Home_Loan requires a valid birth date, occupation, both incomes, loan amount and
                ' tenure, but no branch.
                Case eRequestID.Home_Loan
                    If FirstName = "" Then
                        ErrorStr = "First Name is Wrong"
                        Return False
                    End If
                    If LastName = "" Then
                        ErrorStr = "Last Name is Wrong"
                        Return False
                    End If
                    ' IsDateNull rejects an unset date; otherwise the date must not be later than
                    ' the bank's WorkingDate, so a birth date equal to the working date passes.
                    If IsDateNull(BirthDate) Then
                        ErrorStr = "Birth Date is Wrong"
                        Return False
                    ElseIf BirthDate > CDate(BusinessObj.WorkingDate) Then
                        ErrorStr = "Birth Date can not be Greater than Current Date"
                        Return False
                    End If
                    If Mobile = "" Then
                        ErrorStr = "Mobile Number is Wrong"
                        Return False
                    End If
                    If ResAddress = "" Then
                        ErrorStr = "Address is Wrong"
                        Return False
                    End If
                    If ResPin = "" Then
                        ErrorStr = "Pincode is Wrong"
                        Return False
                    End If
                    ' City may be 0 here if OtherCityName is filled in; only both missing fails.
                    ' Example: ResCity = 0 with any non-empty OtherCityName passes, while ResCity
                    ' = 0 with OtherCityName = "" reports "City is Wrong".
                    If ResCity = 0 And OtherCityName = "" Then
                        ErrorStr = "City is Wrong"
                        Return False
                    End If
                    If Email = "" Then
                        ErrorStr = "Email ID is Wrong"
                        Return False
                    End If
                    If Occupation = 0 Then
                        ErrorStr = "Occupation is Wrong"
                        Return False
                    End If
                    ' Example: GrossIncome = 50000 and NetIncome = 0 passes this check, then fails
                    ' at the next one with "Net Income is Wrong".
                    If GrossIncome <= 0 Then
                        ErrorStr = "Gross Income is Wrong"
                        Return False
                    End If
                    If NetIncome <= 0 Then
                        ErrorStr = "Net Income is Wrong"
                        Return False
                    End If
                    If LoanAmount <= 0 Then
                        ErrorStr = "Loan Amount Required is Wrong"
                        Return False
                    End If
                    ' Tenure is the last Home_Loan rule; if it passes, control leaves the Select
                    ' and the method returns True.
                    If Tenure <= 0 Then
                        ErrorStr = "Tenure is Wrong"
                        Return False
                    End If


                ' These three types require years at the current residence, residence phone,
                ' mobile and office phone, occupation and net income, but no address, pin or gross
                ' income.
                Case eRequestID.Personal_Loan, eRequestID.Magnus, eRequestID.Magnus_Ultima
                    If FirstName = "" Then
                        ErrorStr = "First Name is Wrong"
                        Return False
                    End If
                    If LastName = "" Then
                        ErrorStr = "Last Name is Wrong"
                        Return False
                    End If
                    If IsDateNull(BirthDate) Then
                        ErrorStr = "Birth Date is Wrong"
                        Return False
                    ElseIf BirthDate > CDate(BusinessObj.WorkingDate) Then
                        ErrorStr = "Birth Date can not be Greater than Current Date"
                        Return False
                    End If
                    If YearsResident <= 0 Then
                        ErrorStr = "Years as Current Resident is Wrong"
                        Return False
                    End If
                    If ResCity = 0 Then
                        ErrorStr = "City is Wrong"
                        Return False
                    End If
                    If Email = "" Then
                        ErrorStr = "Email ID is Wrong"
                        Return False
                    End If
                    If ResPhone = "" Then
                        ErrorStr = "Residence Phone is Wrong"
                        Return False
                    End If
                    If Mobile = "" Then
                        ErrorStr = "Mobile Number is Wrong"
                        Return False
                    End If
                    If OfficePhone = "" Then
                        ErrorStr = "Office Phone is Wrong"
                        Return False
                    End If
                    If Occupation = 0 Then
                        ErrorStr = "Occupation is Wrong"
                        Return False
                    End If
                    If NetIncome <= 0 Then
                        ErrorStr = "Net Income is Wrong"
                        Return False
                    End If


                ' Same rules as the personal-loan group except that BrandName takes the place of
                ' YearsResident.
                Case eRequestID.Add_Comfort_Loan
                    If FirstName = "" Then
                        ErrorStr = "First Name is Wrong"
                        Return False
                    End If
                    If LastName = "" Then
                        ErrorStr = "Last Name is Wrong"
                        Return False
                    End If
                    If IsDateNull(BirthDate) Then
                        ErrorStr = "Birth Date is Wrong"
                        Return False
                    ElseIf BirthDate > CDate(BusinessObj.WorkingDate) Then
                        ErrorStr = "Birth Date can not be Greater than Current Date"
                        Return False
                    End If

                    ' BrandName is required only for Add_Comfort_Loan.
                    If BrandName = "" Then
                        ErrorStr = "Brand Name is Wrong"
                        Return False
                    End If

                    If ResCity = 0 Then
                        ErrorStr = "City is Wrong"
                        Return False
                    End If
                    If Email = "" Then
                        ErrorStr = "Email ID is Wrong"
                        Return False
                    End If
                    If ResPhone = "" Then
                        ErrorStr = "Residence Phone is Wrong"
                        Return False
                    End If
                    If Mobile = "" Then
                        ErrorStr = "Mobile Number is Wrong"
                        Return False
                    End If
                    If OfficePhone = "" Then
                        ErrorStr = "Office Phone is Wrong"
                        Return False
                    End If
                    If Occupation = 0 Then
                        ErrorStr = "Occupation is Wrong"
                        Return False
                    End If
                    If NetIncome <= 0 Then
                        ErrorStr = "Net Income is Wrong"
                        Return False
                    End If


                ' Credit_Card alone requires Designation and a positive MaxCardLimit; it also
                ' needs the full address, city and pin, but no occupation.
                Case eRequestID.Credit_Card
                    If FirstName = "" Then
                        ErrorStr = "First Name is Wrong"
                        Return False
                    End If
                    If LastName = "" Then
                        ErrorStr = "Last Name is Wrong"
                        Return False
                    End If
                    If Email = "" Then
                        ErrorStr = "Email ID is Wrong"
                        Return False
                    End If
                    If IsDateNull(BirthDate) Then
                        ErrorStr = "Birth Date is Wrong"
                        Return False
                    ElseIf BirthDate > CDate(BusinessObj.WorkingDate) Then
                        ErrorStr = "Birth Date can not be Greater than Current Date"
                        Return False
                    End If
                    If Designation = "" Then
                        ErrorStr = "Designation is Wrong"
                        Return False
                    End If
                    If NetIncome <= 0 Then
                        ErrorStr = "Net Income is Wrong"
                        Return False
                    End If
                    ' Example: MaxCardLimit = 0 fails here even when every earlier Credit_Card
                    ' field is filled in.
                    If MaxCardLimit <= 0 Then
                        ErrorStr = "Maximum Card Limit is Wrong"
                        Return False
                    End If

                    If ResAddress = "" Then
                        ErrorStr = "Address is Wrong"
                        Return False
                    End If
                    If ResCity = 0 Then
                        ErrorStr = "City is Wrong"
                        Return False
                    End If
                    If ResPin = "" Then
                        ErrorStr = "Pincode is Wrong"
                        Return False
                    End If
                    If Mobile = "" Then
                        ErrorStr = "Mobile Number is Wrong"
                        Return False
                    End If

                ' Catches values that passed the 5 to 15 range check but have no rule set above.
                Case Else
                    ErrorStr = "Request Type is Wrong"
                    Return False
            End Select

            ' Reached only when no rule in the selected branch returned False.
            IsValid = True
        Catch ex As Exception
            ' Failures inside validation, such as an error while loading bank parameters or
            ' converting WorkingDate with CDate, are wrapped and rethrown, not returned as False.
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

End Class
