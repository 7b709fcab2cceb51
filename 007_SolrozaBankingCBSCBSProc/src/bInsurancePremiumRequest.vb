' Loads, saves and posts day-end vouchers for insurance premium request records, which are held as
' a single row in the shared DataTable rsMain. GetRecord and GetRecordbyDailyAuto fetch a table
' from dInsurancePremiumRequest and, when it has rows, FillProperties copies row 0 into the
' properties. InsertUpdateRecord goes the other way: it prepares a row, copies the properties into
' it with FillRs, hands the table to the data layer and then reloads the properties from it. The
' two voucher functions read the binsurancecontrol settings for an insurance type and the day-end
' list, total amounts over the rows, and post paired credit and debit entries through
' bDailyTransactions. getslabNumber maps a sum assured onto one of five amount bands used by the
' reserve calculation.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSBusiness
Imports Solroza.Banking.CBS.CBSData


''' <summary>
''' Each instance carries one request's fields plus rsMain, so a load and the update that follows it
''' must use the same instance for the update to find the loaded row.
''' </summary>
Public Class bInsurancePremiumRequest
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the function name to LANVOVEXError in each Catch block below, so a rethrown
    ''' error names both the module and the function it came from.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInsurancePremiumRequest"
    Private mvarAuto As Long
    Private mvarPolicyNumber As Long
    ''' <summary>
    ''' Date fields are typed as Object so they can hold DBNull.Value when the column is null. This
    ''' applies to DueDate, ValidUpto, RecDate, ProcessDate, ESCTrnDate and PremiumUpTo, and FillRs
    ''' passes each of them through FormatDateForDB instead of assigning it directly.
    ''' </summary>
    Private mvarDueDate As Object
    Private mvarPremiumAmount As Decimal
    Private mvarPolicyHolderName As String
    Private mvarValidUpto As Object
    Private mvarDebitAccountNo As Double
    ''' <summary>
    ''' Stored as Byte although the ModeofPayment property exposes Double, so each set narrows the
    ''' value. A value above 255 or below 0 raises an OverflowException, and a fraction is rounded
    ''' to the nearest whole number with ties going to the even one.
    ''' </summary>
    Private mvarModeofPayment As Byte
    Private mvarRecDate As Object
    Private mvarRecAmount As Decimal
    Private mvarIsProcess As Byte
    Private mvarProcessDate As Object
    Private mvarStatus As Byte
    Private mvarDailyAuto As Long
    Private mvarBranchCode As Long
    Private mvarRemarks As String
    Private mvarDueFor As String
    Private mvarDestAcType As Integer
    Private mvarDestAcNo As Double
    Private mvarMICRcode As Integer
    Private mvarESCTrnDate As Object
    Private mvarESCAmont As Decimal
    Private mvarESCClientRef As Integer
    Private mvarPremiumUpTo As Object
    Private mvarInsuranceType As Byte
    Private mvarSumassure As Decimal
    ''' <summary>
    ''' Decimal field behind the Double property InsurancePartyCrAcNo, so every get and set converts
    ''' between the two types.
    ''' </summary>
    Private mvarInsurancePartyCrAcNo As Decimal
    Private mvarPremiumtype As String
    Private mvarUserID As String
    Private mvarUserAddress As String
    Private mvarUserEmail As String
    Private mvarUserMobileNo As String
    Private mvarCartType As Byte
    ''' <summary>
    ''' String field behind the Long property CardNo. A set stores the number's text, and a get
    ''' converts that text back to a Long, so text that is not a whole number makes the getter
    ''' throw.
    ''' </summary>
    Private mvarCardNo As String
    ''' <summary>
    ''' Date field behind the String property ExpiryDate, so the setter parses the text as a date.
    ''' Neither FillProperties nor FillRs touches it, so it is never loaded from or saved to the
    ''' table.
    ''' </summary>
    Private mvarExpiryDate As Date
    Private mvarCurreny As String
    Private mvarPGRefNo As String
    Private mvarPGResponse As String
    Private mvarClgAuto As Long  'local copy
    Private mvarCreditAcNo As Long  'local copy
    Private mVarRecordNo As Long
    ''' <summary>
    ''' Holds the table last returned by the data layer. FillProperties and FillRs both work only on
    ''' Rows(0), so the row being loaded or saved must be the first one.
    ''' </summary>
    Dim rsMain As New DataTable
    ''' <summary>
    ''' Set by InsertUpdateRecord to the row being saved, which is either a newly appended row or
    ''' the existing Rows(0).
    ''' </summary>
    Dim dr As DataRow
    ''' <summary>
    ''' Read from the Auto column by FillProperties but never written by FillRs, so the value stored
    ''' in the table comes from the data layer and not from this property.
    ''' </summary>
    Public Property auto() As Long
        Get
            auto = mvarAuto
        End Get
        Set(ByVal value As Long)
            mvarAuto = value
        End Set
    End Property
    ''' <summary>
    ''' FillRs writes this to a column named Clgauto, while FillProperties reads it from ClgAuto.
    ''' DataTable looks up a column name without regard to case when only one column matches, so
    ''' both names reach the same column.
    ''' </summary>
    Public Property Clgauto() As Long
        Get

            Clgauto = mvarClgAuto

        End Get
        Set(ByVal value As Long)

            mvarClgAuto = value

        End Set
    End Property
    Public Property CreditAcNo() As Long
        Get

            CreditAcNo = mvarCreditAcNo

        End Get
        Set(ByVal value As Long)

            mvarCreditAcNo = value

        End Set
    End Property
    ''' <summary>
    ''' The PremiumUpTo column is what GeneratevoucherofPremiumAppropriation compares, row by row,
    ''' against the bank's year-end date to count the days still to run.
    ''' </summary>
    Public Property PremiumUpTo() As Object
        Get
            PremiumUpTo = mvarPremiumUpTo
        End Get
        Set(ByVal value As Object)

            mvarPremiumUpTo = value

        End Set


    End Property
    Public Property InsurancePartyCrAcNo() As Double
        Get
            InsurancePartyCrAcNo = mvarInsurancePartyCrAcNo
        End Get
        Set(ByVal value As Double)
            mvarInsurancePartyCrAcNo = value
        End Set
    End Property
    Public Property InsuranceType() As Byte
        Get
            InsuranceType = mvarInsuranceType
        End Get
        Set(ByVal value As Byte)
            mvarInsuranceType = value
        End Set
    End Property
    ''' <summary>
    ''' The Sumassure column drives the reserve voucher: rows with zero are skipped, and nonzero
    ''' values choose the slab through getslabNumber.
    ''' </summary>
    Public Property Sumassure() As Decimal
        Get
            Sumassure = mvarSumassure
        End Get
        Set(ByVal value As Decimal)
            mvarSumassure = value
        End Set
    End Property
    Public Property PolicyNumber() As Long
        Get

            PolicyNumber = mvarPolicyNumber

        End Get
        Set(ByVal Value As Long)

            mvarPolicyNumber = Value

        End Set
    End Property
    Public Property ESCClientRef() As Integer
        Get

            ESCClientRef = mvarESCClientRef

        End Get
        Set(ByVal Value As Integer)

            mvarESCClientRef = Value

        End Set
    End Property
    ''' <summary>
    ''' InsertUpdateRecord passes this through CDate before an insert, so it must hold a date value
    ''' at that point. CDate on DBNull.Value throws InvalidCastException, which the Catch there
    ''' rewraps.
    ''' </summary>
    Public Property DueDate() As Object
        Get

            DueDate = mvarDueDate

        End Get
        Set(ByVal value As Object)

            mvarDueDate = value

        End Set
    End Property
    Public Property ESCTrnDate() As Object
        Get

            ESCTrnDate = mvarESCTrnDate

        End Get
        Set(ByVal value As Object)

            mvarESCTrnDate = value

        End Set
    End Property
    Public Property ESCAmont() As Decimal
        Get

            ESCAmont = mvarESCAmont

        End Get
        Set(ByVal Value As Decimal)

            mvarESCAmont = Value

        End Set
    End Property
    Public Property MICRcode() As Integer
        Get

            MICRcode = mvarMICRcode

        End Get
        Set(ByVal Value As Integer)

            mvarMICRcode = Value

        End Set
    End Property
    Public Property DestAcNo() As Double
        Get

            DestAcNo = mvarDestAcNo

        End Get
        Set(ByVal Value As Double)

            mvarDestAcNo = Value

        End Set
    End Property
    Public Property DestAcType() As Integer
        Get

            DestAcType = mvarDestAcType

        End Get
        Set(ByVal Value As Integer)

            mvarDestAcType = Value

        End Set
    End Property

    Public Property PremiumAmount() As Decimal
        Get

            PremiumAmount = mvarPremiumAmount

        End Get
        Set(ByVal Value As Decimal)

            mvarPremiumAmount = Value

        End Set
    End Property
    Public Property PolicyHolderName() As String
        Get

            PolicyHolderName = mvarPolicyHolderName

        End Get
        Set(ByVal Value As String)

            mvarPolicyHolderName = Value

        End Set
    End Property
    Public Property ValidUpto() As Object
        Get

            ValidUpto = mvarValidUpto

        End Get

        Set(ByVal value As Object)

            mvarValidUpto = value

        End Set
    End Property

    Public Property DebitAccountNo() As Double
        Get

            DebitAccountNo = mvarDebitAccountNo

        End Get
        Set(ByVal Value As Double)

            mvarDebitAccountNo = Value

        End Set
    End Property

    Public Property ModeofPayment() As Double
        Get

            ModeofPayment = mvarModeofPayment

        End Get
        Set(ByVal Value As Double)

            mvarModeofPayment = Value

        End Set
    End Property

    Public Property RecDate() As Object
        Get

            RecDate = mvarRecDate

        End Get
        Set(ByVal value As Object)

            mvarRecDate = value

        End Set
    End Property
    ''' <summary>
    ''' The RecAmount column is the premium that both voucher functions accumulate. FillRs rounds
    ''' this property to two decimal places before storing it.
    ''' </summary>
    Public Property RecAmount() As Decimal
        Get

            RecAmount = mvarRecAmount

        End Get
        Set(ByVal Value As Decimal)

            mvarRecAmount = Value

        End Set
    End Property
    Public Property IsProcess() As Byte
        Get

            IsProcess = mvarIsProcess

        End Get
        Set(ByVal Value As Byte)

            mvarIsProcess = Value

        End Set
    End Property
    Public Property ProcessDate() As Object
        Get

            ProcessDate = mvarProcessDate

        End Get
        Set(ByVal value As Object)

            mvarProcessDate = value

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
    ''' <summary>
    ''' GetRecordbyDailyAuto finds records by this value together with a transaction date and a
    ''' branch code.
    ''' </summary>
    Public Property DailyAuto() As Long
        Get

            DailyAuto = mvarDailyAuto

        End Get
        Set(ByVal Value As Long)

            mvarDailyAuto = Value

        End Set
    End Property

    Public Property BranchCode() As Long
        Get

            BranchCode = mvarBranchCode

        End Get
        Set(ByVal Value As Long)

            mvarBranchCode = Value

        End Set
    End Property

    Public Property Remarks() As String
        Get

            Remarks = mvarRemarks

        End Get
        Set(ByVal Value As String)

            mvarRemarks = Value

        End Set
    End Property
    Public Property DueFor() As String
        Get

            DueFor = mvarDueFor

        End Get
        Set(ByVal Value As String)

            mvarDueFor = Value

        End Set
    End Property


    Public Property Premiumtype() As String
        Get

            Premiumtype = mvarPremiumtype

        End Get
        Set(ByVal Value As String)

            mvarPremiumtype = Value

        End Set
    End Property
    Public Property UserID() As String
        Get

            UserID = mvarUserID

        End Get
        Set(ByVal Value As String)

            mvarUserID = Value

        End Set
    End Property
    Public Property UserAddress() As String
        Get

            UserAddress = mvarUserAddress

        End Get
        Set(ByVal Value As String)

            mvarUserAddress = Value

        End Set
    End Property
    Public Property UserEmail() As String
        Get

            UserEmail = mvarUserEmail

        End Get
        Set(ByVal Value As String)

            mvarUserEmail = Value

        End Set
    End Property
    Public Property UserMobileNo() As String
        Get

            UserMobileNo = mvarUserMobileNo

        End Get
        Set(ByVal Value As String)

            mvarUserMobileNo = Value

        End Set
    End Property
    Public Property CartType() As Byte
        Get

            CartType = mvarCartType

        End Get
        Set(ByVal Value As Byte)

            mvarCartType = Value

        End Set
    End Property
    ''' <summary>
    ''' When the CardNo column is null, FillProperties sets this property to 0, which stores the
    ''' text of zero in the String field.
    ''' </summary>
    Public Property CardNo() As Long
        Get

            CardNo = mvarCardNo

        End Get
        Set(ByVal Value As Long)

            mvarCardNo = Value

        End Set
    End Property

    Public Property ExpiryDate() As String
        Get

            ExpiryDate = mvarExpiryDate

        End Get
        Set(ByVal Value As String)

            mvarExpiryDate = Value

        End Set
    End Property
    Public Property Curreny() As String
        Get

            Curreny = mvarCurreny

        End Get
        Set(ByVal Value As String)

            mvarCurreny = Value

        End Set
    End Property
    Public Property PGRefNo() As String
        Get

            PGRefNo = mvarPGRefNo

        End Get
        Set(ByVal Value As String)

            mvarPGRefNo = Value

        End Set
    End Property
    Public Property PGResponse() As String
        Get

            PGResponse = mvarPGResponse

        End Get
        Set(ByVal Value As String)

            mvarPGResponse = Value

        End Set
    End Property

    Public Property RecordNo() As Long
        Get

            RecordNo = mVarRecordNo

        End Get
        Set(ByVal Value As Long)

            mVarRecordNo = Value

        End Set
    End Property


    ''' <summary>
    ''' Copies every column of rsMain.Rows(0) into the matching property. A DBNull becomes 0 for
    ''' numeric fields, an empty string for text fields and DBNull.Value for the Object date fields.
    ''' At least one row is needed, because an empty table makes Rows(0) throw; that is why both Get
    ''' functions call this only after checking Rows.Count. Values pass through the property
    ''' setters, so the type conversions those setters perform apply here as well.
    ''' </summary>
    Private Sub FillProperties()
        Dim strFunction As String = "FillProperties"
        Try

            With rsMain
                ' IIf evaluates both branches before choosing, which does no harm here because
                ' each branch only reads the same cell. A column name missing from the table makes
                ' Item throw ArgumentException.
                auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                PolicyNumber = IIf(IsDBNull(.Rows(0).Item("PolicyNumber")), 0, .Rows(0).Item("PolicyNumber"))
                ' Date columns keep DBNull.Value instead of a default date, so callers can tell an
                ' unset date from a real one.
                DueDate = IIf(IsDBNull(.Rows(0).Item("DueDate")), DBNull.Value, .Rows(0).Item("DueDate"))
                PremiumAmount = IIf(IsDBNull(.Rows(0).Item("PremiumAmount")), 0, .Rows(0).Item("PremiumAmount"))
                PolicyHolderName = IIf(IsDBNull(.Rows(0).Item("PolicyHolderName")), "", .Rows(0).Item("PolicyHolderName"))
                ValidUpto = IIf(IsDBNull(.Rows(0).Item("ValidUpto")), DBNull.Value, .Rows(0).Item("ValidUpto"))
                DebitAccountNo = IIf(IsDBNull(.Rows(0).Item("DebitAccountNo")), 0, .Rows(0).Item("DebitAccountNo"))
                ModeofPayment = IIf(IsDBNull(.Rows(0).Item("ModeofPayment")), 0, .Rows(0).Item("ModeofPayment"))
                RecDate = IIf(IsDBNull(.Rows(0).Item("RecDate")), DBNull.Value, .Rows(0).Item("RecDate"))
                RecAmount = IIf(IsDBNull(.Rows(0).Item("RecAmount")), 0, .Rows(0).Item("RecAmount"))
                IsProcess = IIf(IsDBNull(.Rows(0).Item("IsProcess")), 0, .Rows(0).Item("IsProcess"))
                ProcessDate = IIf(IsDBNull(.Rows(0).Item("ProcessDate")), DBNull.Value, .Rows(0).Item("ProcessDate"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                DueFor = IIf(IsDBNull(.Rows(0).Item("DueFor")), "", .Rows(0).Item("DueFor"))
                ESCTrnDate = IIf(IsDBNull(.Rows(0).Item("ESCTrnDate")), DBNull.Value, .Rows(0).Item("ESCTrnDate"))
                ESCAmont = IIf(IsDBNull(.Rows(0).Item("ESCAmont")), 0, .Rows(0).Item("ESCAmont"))
                MICRcode = IIf(IsDBNull(.Rows(0).Item("MICRcode")), 0, .Rows(0).Item("MICRcode"))
                DestAcNo = IIf(IsDBNull(.Rows(0).Item("DestAcNo")), 0, .Rows(0).Item("DestAcNo"))
                DestAcType = IIf(IsDBNull(.Rows(0).Item("DestAcType")), 0, .Rows(0).Item("DestAcType"))
                ESCClientRef = IIf(IsDBNull(.Rows(0).Item("ESCClientRef")), 0, .Rows(0).Item("ESCClientRef"))
                PremiumUpTo = IIf(IsDBNull(.Rows(0).Item("PremiumUpTo")), DBNull.Value, .Rows(0).Item("PremiumUpTo"))
                InsuranceType = IIf(IsDBNull(.Rows(0).Item("InsuranceType")), 0, .Rows(0).Item("InsuranceType"))
                Sumassure = IIf(IsDBNull(.Rows(0).Item("Sumassure")), 0, .Rows(0).Item("Sumassure"))
                InsurancePartyCrAcNo = IIf(IsDBNull(.Rows(0).Item("InsurancePartyCrAcNo")), 0, .Rows(0).Item("InsurancePartyCrAcNo"))

                Premiumtype = IIf(IsDBNull(.Rows(0).Item("Premiumtype")), "", .Rows(0).Item("Premiumtype"))
                UserID = IIf(IsDBNull(.Rows(0).Item("UserID")), "", .Rows(0).Item("UserID"))
                UserAddress = IIf(IsDBNull(.Rows(0).Item("UserAddress")), "", .Rows(0).Item("UserAddress"))
                UserEmail = IIf(IsDBNull(.Rows(0).Item("UserEmail")), "", .Rows(0).Item("UserEmail"))
                UserMobileNo = IIf(IsDBNull(.Rows(0).Item("UserMobileNo")), "", .Rows(0).Item("UserMobileNo"))
                CartType = IIf(IsDBNull(.Rows(0).Item("CartType")), 0, .Rows(0).Item("CartType"))
                CardNo = IIf(IsDBNull(.Rows(0).Item("CardNo")), 0, .Rows(0).Item("CardNo"))
                Curreny = IIf(IsDBNull(.Rows(0).Item("Curreny")), "", .Rows(0).Item("Curreny"))
                PGRefNo = IIf(IsDBNull(.Rows(0).Item("PGRefNo")), "", .Rows(0).Item("PGRefNo"))
                PGResponse = IIf(IsDBNull(.Rows(0).Item("PGResponse")), "", .Rows(0).Item("PGResponse"))
                Clgauto = IIf(IsDBNull(.Rows(0).Item("ClgAuto")), 0, .Rows(0).Item("ClgAuto"))
                CreditAcNo = IIf(IsDBNull(.Rows(0).Item("CreditAcNo")), 0, .Rows(0).Item("CreditAcNo"))
                RecordNo = IIf(IsDBNull(.Rows(0).Item("RecordNo")), 0, .Rows(0).Item("RecordNo"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties back into rsMain.Rows(0), the reverse of FillProperties, except that
    ''' Auto and ExpiryDate are not written. Rows(0) must already exist; InsertUpdateRecord provides
    ''' it by appending a row or reusing the loaded one before calling here.
    ''' </summary>
    Private Sub FillRs()
        Dim strFunction As String = "FillRs"
        Try
            With rsMain
                .Rows(0).Item("PolicyNumber") = PolicyNumber
                ' Each Object date goes through FormatDateForDB instead of being assigned
                ' directly, because the property may hold DBNull.Value or an object that is not a
                ' Date.
                .Rows(0).Item("DueDate") = FormatDateForDB(DueDate)
                ' Math.Round with no rounding mode uses banker's rounding, so 10.125 is stored as
                ' 10.12 and 10.135 as 10.14. RecAmount, ESCAmont and Sumassure are rounded the
                ' same way below.
                .Rows(0).Item("PremiumAmount") = Math.Round(PremiumAmount, 2)
                .Rows(0).Item("PolicyHolderName") = PolicyHolderName
                .Rows(0).Item("ValidUpto") = FormatDateForDB(ValidUpto)
                .Rows(0).Item("DebitAccountNo") = DebitAccountNo
                .Rows(0).Item("ModeofPayment") = ModeofPayment
                .Rows(0).Item("RecDate") = FormatDateForDB(RecDate)
                .Rows(0).Item("RecAmount") = Math.Round(RecAmount, 2)
                .Rows(0).Item("IsProcess") = IsProcess
                .Rows(0).Item("ProcessDate") = FormatDateForDB(ProcessDate)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("DailyAuto") = DailyAuto
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("Remarks") = Remarks
                .Rows(0).Item("DueFor") = DueFor
                .Rows(0).Item("ESCTrnDate") = FormatDateForDB(ESCTrnDate)
                .Rows(0).Item("ESCAmont") = Math.Round(ESCAmont, 2)
                .Rows(0).Item("MICRcode") = MICRcode
                .Rows(0).Item("DestAcNo") = DestAcNo
                .Rows(0).Item("DestAcType") = DestAcType
                .Rows(0).Item("ESCClientRef") = ESCClientRef
                .Rows(0).Item("PremiumUpTo") = FormatDateForDB(PremiumUpTo)
                .Rows(0).Item("InsuranceType") = InsuranceType
                .Rows(0).Item("Sumassure") = Math.Round(Sumassure, 2)
                .Rows(0).Item("InsurancePartyCrAcNo") = InsurancePartyCrAcNo


                .Rows(0).Item("Premiumtype") = Premiumtype
                .Rows(0).Item("UserID") = UserID
                .Rows(0).Item("UserAddress") = UserAddress
                .Rows(0).Item("UserEmail") = UserEmail
                .Rows(0).Item("UserMobileNo") = UserMobileNo
                .Rows(0).Item("CartType") = CartType
                .Rows(0).Item("CardNo") = CardNo
                .Rows(0).Item("Curreny") = Curreny
                .Rows(0).Item("PGRefNo") = PGRefNo
                .Rows(0).Item("PGResponse") = PGResponse
                .Rows(0).Item("Clgauto") = Clgauto
                .Rows(0).Item("CreditAcNo") = CreditAcNo
                .Rows(0).Item("RecordNo") = RecordNo


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Asks dInsurancePremiumRequest for the rows matching the policy number and due date,
    ''' forwarding the optional query and policy type unchanged, and keeps the result in rsMain. It
    ''' returns True and loads the properties when at least one row comes back, and otherwise
    ''' returns False and leaves the properties as they were. rsMain is replaced even when the
    ''' result is empty, so update mode in InsertUpdateRecord can only be used after a call that
    ''' returned True.
    ''' </summary>
    Public Function GetRecord(ByVal lngPolicyNumber As Long, ByVal dtDueDate As Date, Optional ByRef sQuery As Object = Nothing, Optional ByVal pPolicyType As String = "") As Boolean
        Dim strFunction As String = "GetRecord"
        Dim objGetRec As New dInsurancePremiumRequest
        Try
            objGetRec = New dInsurancePremiumRequest
            GetRecord = False

            rsMain = objGetRec.GetRecord(lngPolicyNumber, dtDueDate, sQuery, pPolicyType)


            ' Only row 0 is used, so FillProperties ignores any further rows the query returns.
            If rsMain.Rows.Count <> 0 Then
                'Give chance to Class property procedure, to update the recordset
                Call FillProperties()
                GetRecord = True
                Exit Function
            End If
            objGetRec = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Same load path as GetRecord, but keyed on DailyAuto, transaction date and branch code
    ''' instead of policy number and due date. On success rsMain holds the result and the properties
    ''' reflect its first row.
    ''' </summary>
    Public Function GetRecordbyDailyAuto(ByVal lngDailyAuto As Long, ByVal dtTrndate As Date, ByVal intBranchcode As Integer) As Boolean
        Dim strFunction As String = "GetRecord"
        Dim objGetRec As New dInsurancePremiumRequest
        Try
            objGetRec = New dInsurancePremiumRequest
            GetRecordbyDailyAuto = False

            rsMain = objGetRec.GetRecordbyDailyAuto(lngDailyAuto, dtTrndate, intBranchcode)


            If rsMain.Rows.Count <> 0 Then
                'Give chance to Class property procedure, to update the recordset
                Call FillProperties()
                GetRecordbyDailyAuto = True
                Exit Function
            End If
            objGetRec = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Saves the current properties through the data layer's InsertUpdateRecord and returns its
    ''' result. In insert mode it first rebuilds rsMain through GetRecord and then appends a blank
    ''' row. In update mode it reuses Rows(0) of the table loaded earlier by GetRecord or
    ''' GetRecordbyDailyAuto. After the save the properties are reloaded from Rows(0), so any values
    ''' the data layer writes into that row become visible to the caller.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim strFunction As String = "InsertUpdateRecord"
        Try
            Dim objInUpSec As New dInsurancePremiumRequest
            Dim blnRetVal As Boolean
            objInUpSec = New dInsurancePremiumRequest
            ' A new table is built when none exists or when inserting. Or evaluates both sides,
            ' which does no harm because neither side has side effects.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The Boolean result is ignored; what matters is that rsMain is replaced by the
                ' table returned for policy -1, the current DueDate and type XT. That lookup must
                ' return no rows, because a returned row would pass through FillProperties and
                ' replace the properties the caller had already set.
                GetRecord(-1, CDate(Me.DueDate), Nothing, "XT")
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The new row is appended, and FillRs then writes to Rows(0), which is this row
                ' when the lookup came back empty.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' Update mode needs rsMain to hold a loaded row already. An empty table makes
                ' Rows(0) throw, and the Catch rewraps the error.
                dr = rsMain.Rows(0)
            End If
            Me.FillRs()
            ' The whole table, with the row in its added or modified state, goes to the data
            ' layer, and its Boolean result becomes this function's return value.
            blnRetVal = objInUpSec.InsertUpdateRecord(rsMain)
            Call FillProperties()
            objInUpSec = Nothing
            InsertUpdateRecord = blnRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the receipt date straight to the data layer and returns its table unchanged. No state
    ''' of this instance is read or written.
    ''' </summary>
    Public Function getListOfInsurancePremiumReceived(ByVal dtRecDate As Date) As DataTable
        Dim strFunction As String = "getListOfInsurancePremiumReceived"
        Dim objInsurancePremiumRequestdata As New dInsurancePremiumRequest
        Try
            objInsurancePremiumRequestdata = New dInsurancePremiumRequest
            getListOfInsurancePremiumReceived = objInsurancePremiumRequestdata.getListOfInsurancePremiumReceived(dtRecDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' For one insurance type, totals the part of each received premium that falls after the bank's
    ''' year-end date and posts it as a GL transfer, crediting InsurancePLAcno and debiting
    ''' AmortizationGLAcno. Nothing is posted unless the control record is found, both accounts are
    ''' positive and the rounded total is above zero.
    ''' </summary>
    Public Function GeneratevoucherofPremiumAppropriation(ByVal intOperatorID As Integer, ByVal intTerminalId As Integer, ByVal bytInsurancetype As Byte) As Boolean
        Dim strFunction As String = "GeneratevoucherofPremiumResrve"
        Dim objInsuranceData As New dInsurancePremiumRequest
        Dim objinsurancecontrol As binsurancecontrol
        Dim objBankParameters As bBankParameters
        Dim objdailytrnhelper As bDailyTransactions
        Try
            objinsurancecontrol = New binsurancecontrol
            ' The control object's GetRecord loads the settings for this insurance type; when it
            ' returns False the function ends without posting anything.
            If objinsurancecontrol.GetRecord(bytInsurancetype, Nothing) Then
                ' Both GL accounts must be set because the voucher pair needs one account for the
                ' credit and one for the debit.
                If objinsurancecontrol.AmortizationGLAcno > 0 AndAlso objinsurancecontrol.InsurancePLAcno > 0 Then
                    Dim dtlist As DataTable
                    Dim decAmortizationamount As Decimal
                    'Sumassure & RecAmount are same because Premium reserve is applicable only for New Collection.
                    objInsuranceData = New CBSData.dInsurancePremiumRequest()
                    ' getlistForDayEndVoucher supplies the rows that both voucher functions work
                    ' through. This function reads their PremiumUpTo and RecAmount columns.
                    dtlist = objInsuranceData.getlistForDayEndVoucher(bytInsurancetype)
                    objBankParameters = New bBankParameters
                    objBankParameters.GetRecord()
                    ' YearEndDate from the bank parameters is the cut-off, so only coverage days
                    ' after it are counted.
                    Dim dtBookDate As Date = CDate(objBankParameters.YearEndDate)
                    Dim dtPremiumUpto As Date
                    Dim intDayDiff As Integer

                    Dim intRow As Integer
                    For intRow = 0 To dtlist.Rows.Count - 1

                        ' Rows with no PremiumUpTo add nothing. IsNothing catches a Nothing value
                        ' and IsDBNull catches a database null.
                        If Not IsNothing(dtlist.Rows(intRow).Item("PremiumUpTo")) AndAlso Not IsDBNull(dtlist.Rows(intRow).Item("PremiumUpTo")) Then
                            dtPremiumUpto = GetDateFromDB(dtlist.Rows(intRow).Item("PremiumUpTo"))
                            ' Coverage that ends on or before the year-end date has no days left
                            ' to carry forward, so the row is skipped.
                            If dtPremiumUpto <= dtBookDate Then
                                Continue For
                            End If
                            ' DateDiff counts whole days from the year-end date to PremiumUpTo.
                            ' For example, a PremiumUpTo that falls 100 days after the year-end
                            ' date gives 100.
                            intDayDiff = DateDiff(DateInterval.Day, dtBookDate, dtPremiumUpto)
                            If intDayDiff > 0 Then
                                ' Spreads the received amount over a 365-day year: RecAmount 3650
                                ' with 100 days adds 3650 × 100 / 365 = 1000. intDayDiff / 365 is
                                ' a Double division, so the product is computed as a Double and
                                ' converted back to Decimal when it is added.
                                decAmortizationamount += CDec(GetDecimalValue(dtlist.Rows(intRow).Item("RecAmount"))) * (intDayDiff / 365)
                            End If
                        End If

                    Next

                    ' The total is rounded once rather than row by row, so fractions smaller than
                    ' a cent from many rows can add up before rounding.
                    decAmortizationamount = Math.Round(decAmortizationamount, 2)
                    If decAmortizationamount > 0 Then
                        objdailytrnhelper = New bDailyTransactions

                        ' One bDailyTransactions object carries both legs. The debit leg keeps the
                        ' credit leg's amount, voucher type, operator and other settings and
                        ' changes only the account, side and particulars, so both legs are given
                        ' the same amount here.
                        With objdailytrnhelper
                            .AcNo = objinsurancecontrol.InsurancePLAcno
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 3
                            .Amount = decAmortizationamount
                            .Particulars = "Insurace Premium Appropriation Voucher " & objinsurancecontrol.InsurancePLAcno
                            .VoucherType = VoucherTypesEnum.GLTransfer
                            .VoucherTakenFrom = ModuleTypesEnum.CODayEnd
                            .ScrollID = 0
                            .TDBatchNumber = 0
                            .OperatorID = intOperatorID
                            .AuthorisationNode = 1
                            .EntryNode = 1
                            .Supervisor = intTerminalId
                            .SystemGenerated = SystemGeneratedEnum.SystemGenerated
                            .Authorised = 1
                            .TrnProcessType = TransProcessEnum.DayEndProcess

                            ' The debit to AmortizationGLAcno is attempted only when the credit
                            ' insert returns True. The debit insert's own result is not used.
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                .AcNo = objinsurancecontrol.AmortizationGLAcno
                                .CrDr = TransactionNatureEnum.Debit
                                .Particulars = "Insurace Premium Appropriation Voucher " & objinsurancecontrol.AmortizationGLAcno
                                .Authorised = 1
                                .TrnProcessType = TransProcessEnum.DayEndProcess
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End With

                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        Finally
            objInsuranceData = Nothing
            objinsurancecontrol = Nothing
            objBankParameters = Nothing
            objdailytrnhelper = Nothing
        End Try
    End Function
    ''' <summary>
    ''' For one insurance type, sets aside a percentage of each received premium into up to three
    ''' reserve GLs per sum-assured slab. Each reserve total is posted as a credit to
    ''' InsurancePLAcno and a debit to that reserve GL. Slabs come from getslabNumber applied to the
    ''' row's Sumassure. Each of the fifteen slab and reserve combinations keeps its own running
    ''' total across all listed rows, and one voucher pair is posted per combination whose rounded
    ''' total and reserve account are both positive.
    ''' </summary>
    Public Function GeneratevoucherofPremiumResrve(ByVal intOperatorID As Integer, ByVal intTerminalId As Integer, ByVal bytInsurancetype As Byte) As Boolean
        Dim strFunction As String = "GeneratevoucherofPremiumResrve"
        Dim objInsuranceData As New dInsurancePremiumRequest
        Dim objinsurancecontrol As binsurancecontrol
        Try
            objinsurancecontrol = New binsurancecontrol
            If objinsurancecontrol.GetRecord(bytInsurancetype, Nothing) Then
                ' The entry condition checks only slab 1: its upper amount must be set and at
                ' least one of its three percentages must be positive. When that fails, nothing is
                ' posted, even if higher slabs are configured.
                If objinsurancecontrol.Amount1 > 0 AndAlso (objinsurancecontrol.ReservePercentage11 > 0 OrElse _
                     objinsurancecontrol.ReservePercentage12 > 0 OrElse objinsurancecontrol.ReservePercentage13 > 0) Then

                    Dim dblreservAccountNo As Double
                    Dim decAmortizationamount As Decimal

                    ' Fifteen accumulators, named by slab (first digit) and reserve (second
                    ' digit). Each is summed over all rows before any posting.
                    Dim decreservamount11 As Double
                    Dim decreservamount12 As Double
                    Dim decreservamount13 As Double
                    Dim decreservamount21 As Double
                    Dim decreservamount22 As Double
                    Dim decreservamount23 As Double
                    Dim decreservamount31 As Double
                    Dim decreservamount32 As Double
                    Dim decreservamount33 As Double
                    Dim decreservamount41 As Double
                    Dim decreservamount42 As Double
                    Dim decreservamount43 As Double
                    Dim decreservamount51 As Double
                    Dim decreservamount52 As Double
                    Dim decreservamount53 As Double


                    Dim bytslabNumber As Byte
                    Dim decPremium As Decimal
                    Dim dtlist As DataTable
                    objInsuranceData = New CBSData.dInsurancePremiumRequest()
                    dtlist = objInsuranceData.getlistForDayEndVoucher(bytInsurancetype)
                    Dim objBankParameters As New bBankParameters
                    objBankParameters.GetRecord()
                    Dim dtYearDate As Date = CDate(objBankParameters.YearEndDate)

                    For intRow As Integer = 0 To dtlist.Rows.Count - 1

                        ' Rows with zero Sumassure cannot be placed in a slab, and rows with zero
                        ' RecAmount would add nothing, so both are skipped.
                        If GetDecimalValue(dtlist.Rows(intRow).Item("Sumassure")) <> 0 Then
                            decPremium = GetDecimalValue(dtlist.Rows(intRow).Item("RecAmount"))
                            If decPremium = 0 Then
                                Continue For
                            End If
                            ' A result of 0 means the sum assured fits no configured slab, so that
                            ' row adds to no reserve.
                            bytslabNumber = getslabNumber(objinsurancecontrol, GetDecimalValue(dtlist.Rows(intRow).Item("Sumassure")))
                            If bytslabNumber > 0 Then
                                Select Case bytslabNumber
                                    Case 1

                                        If objinsurancecontrol.ReservePercentage11 > 0 AndAlso objinsurancecontrol.ReserveGL11 > 0 Then
                                            ' A percentage counts only when its reserve GL is also
                                            ' set. For example, a premium of 5000 with
                                            ' ReservePercentage11 = 2 adds 5000 × 2 / 100 = 100 to
                                            ' the total for slab 1, reserve 1.
                                            decreservamount11 += decPremium * (objinsurancecontrol.ReservePercentage11 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage12 > 0 AndAlso objinsurancecontrol.ReserveGL12 > 0 Then
                                            decreservamount12 += decPremium * (objinsurancecontrol.ReservePercentage12 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage13 > 0 AndAlso objinsurancecontrol.ReserveGL13 > 0 Then
                                            decreservamount13 += decPremium * (objinsurancecontrol.ReservePercentage13 / 100)
                                        End If

                                    Case 2
                                        If objinsurancecontrol.ReservePercentage21 > 0 AndAlso objinsurancecontrol.ReserveGL21 > 0 Then
                                            decreservamount21 += decPremium * (objinsurancecontrol.ReservePercentage21 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage22 > 0 AndAlso objinsurancecontrol.ReserveGL22 > 0 Then
                                            decreservamount22 += decPremium * (objinsurancecontrol.ReservePercentage22 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage23 > 0 AndAlso objinsurancecontrol.ReserveGL23 > 0 Then
                                            decreservamount23 += decPremium * (objinsurancecontrol.ReservePercentage23 / 100)
                                        End If
                                    Case 3
                                        If objinsurancecontrol.ReservePercentage31 > 0 AndAlso objinsurancecontrol.ReserveGL31 > 0 Then
                                            decreservamount31 += decPremium * (objinsurancecontrol.ReservePercentage31 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage32 > 0 AndAlso objinsurancecontrol.ReserveGL32 > 0 Then
                                            decreservamount32 += decPremium * (objinsurancecontrol.ReservePercentage32 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage33 > 0 AndAlso objinsurancecontrol.ReserveGL33 > 0 Then
                                            decreservamount33 += decPremium * (objinsurancecontrol.ReservePercentage33 / 100)
                                        End If
                                    Case 4
                                        If objinsurancecontrol.ReservePercentage41 > 0 AndAlso objinsurancecontrol.ReserveGL41 > 0 Then
                                            decreservamount41 += decPremium * (objinsurancecontrol.ReservePercentage41 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage42 > 0 AndAlso objinsurancecontrol.ReserveGL42 > 0 Then
                                            decreservamount42 += decPremium * (objinsurancecontrol.ReservePercentage42 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage43 > 0 AndAlso objinsurancecontrol.ReserveGL43 > 0 Then
                                            decreservamount43 += decPremium * (objinsurancecontrol.ReservePercentage43 / 100)
                                        End If
                                    Case 5
                                        If objinsurancecontrol.ReservePercentage51 > 0 AndAlso objinsurancecontrol.ReserveGL51 > 0 Then
                                            decreservamount51 += decPremium * (objinsurancecontrol.ReservePercentage51 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage52 > 0 AndAlso objinsurancecontrol.ReserveGL52 > 0 Then
                                            decreservamount52 += decPremium * (objinsurancecontrol.ReservePercentage52 / 100)
                                        End If
                                        If objinsurancecontrol.ReservePercentage53 > 0 AndAlso objinsurancecontrol.ReserveGL53 > 0 Then
                                            decreservamount53 += decPremium * (objinsurancecontrol.ReservePercentage53 / 100)
                                        End If
                                End Select
                            End If
                        End If
                    Next

                    ' Walks slabs 1 to 5 and, within each slab, reserves 1 to 3, choosing the
                    ' matching reserve GL and running total for posting.
                    For slabcount As Integer = 1 To 5

                        For premiumcount As Integer = 1 To 3
                            Select Case slabcount
                                Case 1
                                    ' Exit For here leaves only the inner premiumcount loop. A
                                    ' slab whose upper amount is 0 is therefore skipped, and the
                                    ' outer loop moves on to the next slab.
                                    If objinsurancecontrol.Amount1 = 0 Then
                                        Exit For
                                    End If
                                    Select Case premiumcount
                                        Case 1
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL11
                                            decAmortizationamount = decreservamount11
                                        Case 2
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL12
                                            decAmortizationamount = decreservamount12
                                        Case 3
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL13
                                            decAmortizationamount = decreservamount13
                                    End Select
                                Case 2
                                    If objinsurancecontrol.Amount2 = 0 Then
                                        Exit For
                                    End If
                                    Select Case premiumcount
                                        Case 1
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL21
                                            decAmortizationamount = decreservamount21
                                        Case 2
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL22
                                            decAmortizationamount = decreservamount22
                                        Case 3
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL23
                                            decAmortizationamount = decreservamount23
                                    End Select
                                Case 3
                                    If objinsurancecontrol.Amount3 = 0 Then
                                        Exit For
                                    End If
                                    Select Case premiumcount
                                        Case 1
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL31
                                            decAmortizationamount = decreservamount31
                                        Case 2
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL32
                                            decAmortizationamount = decreservamount32
                                        Case 3
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL33
                                            decAmortizationamount = decreservamount33
                                    End Select
                                Case 4
                                    If objinsurancecontrol.Amount4 = 0 Then
                                        Exit For
                                    End If
                                    Select Case premiumcount
                                        Case 1
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL41
                                            decAmortizationamount = decreservamount41
                                        Case 2
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL42
                                            decAmortizationamount = decreservamount42
                                        Case 3
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL43
                                            decAmortizationamount = decreservamount43
                                    End Select
                                Case 5
                                    If objinsurancecontrol.Amount5 = 0 Then
                                        Exit For
                                    End If
                                    Select Case premiumcount
                                        Case 1
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL51
                                            decAmortizationamount = decreservamount51
                                        Case 2
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL52
                                            decAmortizationamount = decreservamount52
                                        Case 3
                                            dblreservAccountNo = objinsurancecontrol.ReserveGL53
                                            decAmortizationamount = decreservamount53
                                    End Select
                            End Select

                            ' Each total is rounded to two decimal places with banker's rounding
                            ' before the positive-amount check, so a total of 0.004 becomes 0 and
                            ' posts nothing.
                            decAmortizationamount = Math.Round(decAmortizationamount, 2)
                            If decAmortizationamount > 0 AndAlso dblreservAccountNo > 0 Then
                                ' A new bDailyTransactions object for each pair keeps one pair's
                                ' settings from carrying into the next.
                                Dim objdailytrnhelper As New bDailyTransactions

                                With objdailytrnhelper
                                    .AcNo = objinsurancecontrol.InsurancePLAcno
                                    ' The branch code is the first four characters of
                                    ' InsurancePLAcno as text, so an account number of 1001500012
                                    ' gives branch 1001. The account number needs at least four
                                    ' digits, or Substring throws.
                                    .BranchCode = CType(objinsurancecontrol.InsurancePLAcno.ToString.Substring(0, 4), Integer)
                                    .CrDr = TransactionNatureEnum.Credit
                                    .TrnType = 3
                                    .Amount = decAmortizationamount
                                    .Particulars = "Insurace Premium Resrve Voucher " & dblreservAccountNo
                                    .VoucherType = VoucherTypesEnum.GLTransfer
                                    .VoucherTakenFrom = ModuleTypesEnum.CODayEnd
                                    .ScrollID = 0
                                    .TDBatchNumber = 0
                                    .OperatorID = intOperatorID
                                    .AuthorisationNode = 1
                                    .EntryNode = 1
                                    .Supervisor = intTerminalId
                                    .SystemGenerated = SystemGeneratedEnum.SystemGenerated
                                    .Authorised = 1
                                    .TrnProcessType = TransProcessEnum.DayEndProcess

                                    ' The debit to the reserve GL is attempted only after the
                                    ' credit to InsurancePLAcno returns True. It reuses the same
                                    ' amount and settings, and its own result is not used.
                                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                        .AcNo = dblreservAccountNo
                                        .CrDr = TransactionNatureEnum.Debit
                                        .Particulars = "Insurace Premium reserve Voucher " & objinsurancecontrol.InsurancePLAcno
                                        .Authorised = 1
                                        .TrnProcessType = TransProcessEnum.DayEndProcess
                                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If

                                End With

                            End If
                        Next

                    Next

                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the slab whose band contains the sum assured: slab 1 covers amounts up to Amount1,
    ''' and slab n covers amounts above Amount(n-1) up to Amount n. A slab whose amount is 0 is
    ''' never chosen. For example, with Amount1 100000 and Amount2 500000, a sum of 250000 gives
    ''' slab 2, and 600000 gives 0 when Amount3 to Amount5 are all 0. A non-positive sum also gives
    ''' 0, because the result is then never assigned.
    ''' </summary>
    Private Function getslabNumber(ByVal objinsurancecontrol As binsurancecontrol, ByVal decSumAssuredAmount As Decimal) As Byte
        Dim strFunction As String = "getslabNumber"
        Try
            If decSumAssuredAmount > 0 Then
                With objinsurancecontrol
                    ' Bands are tested in order and the first match wins, so the upper amounts
                    ' must rise from Amount1 to Amount5 for each sum to land in its intended band.
                    If .Amount1 > 0 AndAlso .Amount1 >= decSumAssuredAmount Then
                        getslabNumber = 1
                    ElseIf .Amount2 > 0 AndAlso .Amount1 < decSumAssuredAmount AndAlso .Amount2 >= decSumAssuredAmount Then
                        getslabNumber = 2
                    ElseIf .Amount3 > 0 AndAlso .Amount2 < decSumAssuredAmount AndAlso .Amount3 >= decSumAssuredAmount Then
                        getslabNumber = 3
                    ElseIf .Amount4 > 0 AndAlso .Amount3 < decSumAssuredAmount AndAlso .Amount4 >= decSumAssuredAmount Then
                        getslabNumber = 4
                    ElseIf .Amount5 > 0 AndAlso .Amount4 < decSumAssuredAmount AndAlso .Amount5 >= decSumAssuredAmount Then
                        getslabNumber = 5
                    Else
                        getslabNumber = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, strFunction, g_modName)
        End Try
    End Function
End Class
