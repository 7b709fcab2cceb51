' Loads, edits and saves one user master row through the dIBUserMaster data layer, and also passes
' a set of list, history and update requests straight through to that layer. GetRecord or
' GetRecordByCustID fills the shared DataTable rsMain, and FillProperties then copies row 0 into
' the properties, decrypting the stored pin columns with Decrypt3Des. A caller edits the
' properties and calls InsertUpdateRecord. That method prepares rsMain, snapshots which encrypted
' pin columns change, and lets FillRs copy the properties back into row 0 with nulls for blank or
' zero values and encryption for pins. It then saves and writes pin history. Update mode therefore
' needs a record already loaded on the same instance, and ClientIP, TerminalID and WorkingDate
' should be set before saving because only the history calls read them.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.General

''' <summary>
''' Each instance keeps its own rsMain and its own pin snapshot fields, so one instance should carry
''' one user from load through save. The public methods that only delegate create a fresh
''' dIBUserMaster on each call and do not read or change rsMain or the properties.
''' </summary>
Public Class bIBUserMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed as the module name to LANVOVEXError in every catch block, together with the
    ''' procedure's own Procname constant, so a wrapped error names both the class and the method it
    ''' came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIBUserMaster"
    ''' <summary>
    ''' Backing fields for the public properties. FillProperties sets them from row 0 of rsMain and
    ''' FillRs reads them back through the properties, so each field is tied to its column only by
    ''' the code in those two methods.
    ''' </summary>
    Dim mvarAcNo As String 'local copy
    Dim mvarBranchCode As String 'local copy
    Dim mvarFName As String 'local copy
    Dim mvarLName As String 'local copy
    Dim mvarName As String 'local copy
    Dim mvarAlphaUserId As String 'local copy
    ''' <summary>
    ''' Stored as Double. FillRs writes it to the NumUserId column unchanged, so unlike CustID a
    ''' zero here is saved as 0 and not as a null.
    ''' </summary>
    Dim mvarNumUserId As Double 'local copy
    Dim mvarUserId As String 'local copy
    Dim mvarCustID As Double 'local copy
    Dim mvarRunningCustId As Double 'local copy
    Dim mvarHouse As String 'local copy
    Dim mvarStreet As String 'local copy
    Dim mvarArea As String 'local copy
    Dim mvarCity As String 'local copy
    Dim mvarState As String 'local copy
    Dim mvarPinCode As String 'local copy
    Dim mvarMobile As String 'local copy
    Dim mvaremail As String 'local copy
    ''' <summary>
    ''' Holds the plain value. FillProperties decrypts the Pin column into it, and FillRs writes
    ''' only its Encrypt3Des form back to the column, so the text set here is encrypted on every
    ''' save.
    ''' </summary>
    Dim mvarPin As String 'local copy
    ''' <summary>
    ''' A String flag, unlike the Short IsMobPinChange. A null column is read as a blank string, and
    ''' a blank string is written back as null.
    ''' </summary>
    Dim mvarIsPinChange As String 'local copy
    Dim mvarUsrType As String 'local copy
    Dim mvarIsActive As String 'local copy
    Dim mvarPrimUser As String 'local copy
    Dim mvarEntryOperator As Integer 'local copy
    Dim mvarAuthOperator As Integer 'local copy
    Dim mvarIsPinGenerated As Short 'local copy
    Dim mvarIsPinPrinted As Short 'local copy
    Dim mvarNoofTimesPinPrinted As Short 'local copy
    Dim mvarStatus As Short 'local copy
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value when the column is null. FillRs keeps it only if
    ''' IsDate accepts it; anything else is saved as null.
    ''' </summary>
    Dim mvarLastLogin As Object 'local copy
    Dim mvarEntryDateTime As Object  'local copy
    Dim mvarAuthDateTime As Object 'local copy
    Dim mvarAuthorised As Short 'local copy
    Dim mvarPinGeneratedOpr As Integer 'local copy
    Dim mvarPinGeneratedDateTime As Object 'local copy
    Dim mvarPinPrintedOpr As Integer 'local copy
    Dim mvarPinPrintedDateTime As Object 'local copy
    Dim mvarMName As String 'local copy
    Dim mvarOldUserId As String
    Dim mvarOldPin As String
    Dim mvarTPin As String
    Dim mvarIsTPinChange As String
    Dim mvarIsTPinGenerated As Integer
    Dim mvarIsTPinPrinted As Integer
    Dim mvarNoofTimesTPinPrinted As Integer
    Dim mvarTPinGeneratedOpr As Long
    Dim mvarTPinGeneratedDateTime As Object
    ''' <summary>
    ''' Kept as Long but exposed through the String property TPinPrintedOpr, which converts in both
    ''' directions.
    ''' </summary>
    Dim mvarTPinPrintedOpr As Long
    Dim mvarTPinPrintedDateTime As Object
    ''' <summary>
    ''' FillRs encrypts a non-blank value into the OldTPin column and writes null for a blank one,
    ''' the same pattern used for every pin-like column.
    ''' </summary>
    Dim mvarOldTPin As String
    Dim mvarTPin2 As String
    Dim mvarIsTPin2Change As String
    Dim mvarIsTPin2Generated As Integer
    Dim mvarIsTPin2Printed As Integer
    Dim mvarNoofTimesTPin2Printed As Integer
    Dim mvarTPin2GeneratedOpr As Long
    Dim mvarTPin2GeneratedDateTime As Object
    Dim mvarTPin2PrintedOpr As Long
    Dim mvarTPin2PrintedDateTime As Object
    Dim mvarOldTPin2 As String
    Dim mvarEmailPwdRequired As Short


    Dim mvarMobPin As String
    Dim mvarIsMobPinChange As Short
    Dim mvarIsMobPinGenerated As Short
    Dim mvarIsMobPinPrinted As Short
    Dim mvarNoofTimesMobPinPrinted As Integer
    Dim mvarMobPinGeneratedOpr As Integer
    Dim mvarMobPinGeneratedDateTime As Object
    Dim mvarMobPinPrintedOpr As Integer
    Dim mvarMobPinPrintedDateTime As Object
    Dim mvarMobOldPin As String
    Dim mvarMobTPin As String
    Dim mvarIsMobTPinChange As Short
    Dim mvarIsMobTPinGenerated As Short
    Dim mvarIsMobTPinPrinted As Short
    Dim mvarNoofTimesMobTPinPrinted As Integer
    Dim mvarMobTPinGeneratedOpr As Integer
    Dim mvarMobTPinGeneratedDateTime As Object
    Dim mvarMobTPinPrintedOpr As Integer
    Dim mvarMobTPinPrintedDateTime As Object
    Dim mvarMobOldTPin As String
    Dim mvarMobTPin2 As String
    Dim mvarIsMobTPin2Change As Short
    Dim mvarIsMobTPin2Generated As Short
    Dim mvarIsMobTPin2Printed As Short
    Dim mvarNoofTimesMobTPin2Printed As Integer
    Dim mvarMobTPin2GeneratedOpr As Integer
    Dim mvarMobTPin2GeneratedDateTime As Object
    Dim mvarMobTPin2PrintedOpr As Integer
    Dim mvarMobTPin2PrintedDateTime As Object
    Dim mvarMobOldTPin2 As String

    ''' <summary>
    ''' Snapshot of the stored encrypted Pin, taken by InsertUpdateRecord before FillRs overwrites
    ''' row 0. It and strNewPin are the old and new values sent to the pin history, and the other
    ''' pairs below serve the other five pin columns in the same way. These are fields, so they keep
    ''' the last update's values between calls. History is written only when the local change flag
    ''' from the current call is set.
    ''' </summary>
    Dim strOldPin As String
    Dim strNewPin As String
    Dim strOldTrnPin As String
    Dim strNewTrnPin As String
    Dim strOldTrnPin2 As String
    Dim strNewTrnPin2 As String
    Dim strOldMobPin As String
    Dim strNewMobPin As String
    Dim strOldMobTrnPin1 As String
    Dim strNewMobTrnPin1 As String
    Dim strOldMobTrnPin2 As String
    Dim strNewMobTrnPin2 As String
    ''' <summary>
    ''' ClientIP, TerminalID and WorkingDate are write-only and are read only by the history calls
    ''' in InsertUpdateRecord. If they are not set first, those calls receive Nothing, 0 and the
    ''' default Date.
    ''' </summary>
    Dim mvarClientIP As String
    Dim mvarTerminalID As Integer
    Dim mvarWorkingDate As Date

    ''' <summary>
    ''' Along with SMSPwdRequired, written back by FillRs exactly as held, with no zero-to-null
    ''' mapping.
    ''' </summary>
    Dim mvarCellProviderId As Short
    Dim mvarSMSPwdRequired As Short

    ''' <summary>
    ''' The fields from here to AddressType default to blank or 0 when their column is null, and
    ''' FillRs writes them back as held. As a result, a null numeric column in this group is saved
    ''' as 0 after a load and save.
    ''' </summary>
    Dim mvarThumbTextFIR As String
    Dim mvarThumbImpressionReq As Short
    Dim mvarImageCaptchaReq As Short
    Dim mvarDueDate As Date
    Dim mvarSecurityQuestionReq As Short
    Dim mvarVerifiedImageCode As Integer
    Dim mvarVerifiedImageText As String
    Dim mvarAddressType As Short
    ''' <summary>
    ''' Shared working table. The Get methods replace it, FillProperties and FillRs read and write
    ''' only Rows(0), and InsertUpdateRecord hands it to the data layer. As a fresh New DataTable it
    ''' has no row 0, so FillProperties or FillRs would fail on Rows(0) until a load or an insert
    ''' supplies one.
    ''' </summary>
    Dim rsMain As New DataTable

    ''' <summary>
    ''' AcNo, BranchCode and the name properties are blank when their column is null, and FillRs
    ''' stores a blank as null. The pair therefore round-trips a null column without change.
    ''' </summary>
    Public Property AcNo() As String
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal vData As String)
            mvarAcNo = vData
        End Set
    End Property

    Public Property BranchCode() As String
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vData As String)
            mvarBranchCode = vData
        End Set
    End Property

    Public Property FName() As String
        Get
            FName = mvarFName
        End Get
        Set(ByVal vData As String)
            mvarFName = vData
        End Set
    End Property

    Public Property LName() As String
        Get
            LName = mvarLName
        End Get
        Set(ByVal vData As String)
            mvarLName = vData
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal vData As String)
            mvarName = vData
        End Set
    End Property

    Public Property AlphaUserId() As String
        Get
            AlphaUserId = mvarAlphaUserId
        End Get
        Set(ByVal vData As String)
            mvarAlphaUserId = vData
        End Set
    End Property

    ''' <summary>
    ''' No zero-to-null mapping applies on save; see the note on its backing field.
    ''' </summary>
    Public Property NumUserId() As Double
        Get
            NumUserId = mvarNumUserId
        End Get
        Set(ByVal vData As Double)
            mvarNumUserId = vData
        End Set
    End Property

    Public Property UserId() As String
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal vData As String)
            mvarUserId = vData
        End Set
    End Property

    ''' <summary>
    ''' CustID round-trips a null column: FillProperties reads null as 0, and FillRs turns 0 back
    ''' into null. The same holds for RunningCustId.
    ''' </summary>
    Public Property CustID() As Double
        Get
            CustID = mvarCustID
        End Get
        Set(ByVal vData As Double)
            mvarCustID = vData
        End Set
    End Property

    Public Property RunningCustId() As Double
        Get
            RunningCustId = mvarRunningCustId
        End Get
        Set(ByVal vData As Double)
            mvarRunningCustId = vData
        End Set
    End Property

    ''' <summary>
    ''' House through PinCode, Mobile and email follow the blank-to-null rule in FillRs and the
    ''' null-to-blank rule in FillProperties.
    ''' </summary>
    Public Property House() As String
        Get
            House = mvarHouse
        End Get
        Set(ByVal vData As String)
            mvarHouse = vData
        End Set
    End Property

    Public Property Street() As String
        Get
            Street = mvarStreet
        End Get
        Set(ByVal vData As String)
            mvarStreet = vData
        End Set
    End Property

    Public Property Area() As String
        Get
            Area = mvarArea
        End Get
        Set(ByVal vData As String)
            mvarArea = vData
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal vData As String)
            mvarCity = vData
        End Set
    End Property

    Public Property State() As String
        Get
            State = mvarState
        End Get
        Set(ByVal vData As String)
            mvarState = vData
        End Set
    End Property

    Public Property PinCode() As String
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal vData As String)
            mvarPinCode = vData
        End Set
    End Property

    Public Property Mobile() As String
        Get
            Mobile = mvarMobile
        End Get
        Set(ByVal vData As String)
            mvarMobile = vData
        End Set
    End Property

    Public Property email() As String
        Get
            email = mvaremail
        End Get
        Set(ByVal vData As String)
            mvaremail = vData
        End Set
    End Property

    ''' <summary>
    ''' Assigning a plain value here and calling InsertUpdateRecord is how a new Pin reaches the
    ''' database. FillRs encrypts it, and in Update mode the encrypted form is also compared with
    ''' the stored one to decide on history.
    ''' </summary>
    Public Property Pin() As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal vData As String)
            mvarPin = vData
        End Set
    End Property

    Public Property IsPinChange() As String
        Get
            IsPinChange = mvarIsPinChange
        End Get
        Set(ByVal vData As String)
            mvarIsPinChange = vData
        End Set
    End Property

    Public Property UsrType() As String
        Get
            UsrType = mvarUsrType
        End Get
        Set(ByVal vData As String)
            mvarUsrType = vData
        End Set
    End Property

    Public Property IsActive() As String
        Get
            IsActive = mvarIsActive
        End Get
        Set(ByVal vData As String)
            mvarIsActive = vData
        End Set
    End Property

    Public Property PrimUser() As String
        Get
            PrimUser = mvarPrimUser
        End Get
        Set(ByVal vData As String)
            mvarPrimUser = vData
        End Set
    End Property

    Public Property EntryOperator() As Integer
        Get
            EntryOperator = mvarEntryOperator
        End Get
        Set(ByVal vData As Integer)
            mvarEntryOperator = vData
        End Set
    End Property

    Public Property AuthOperator() As Integer
        Get
            AuthOperator = mvarAuthOperator
        End Get
        Set(ByVal vData As Integer)
            mvarAuthOperator = vData
        End Set
    End Property

    ''' <summary>
    ''' Short flag. FillRs stores 0 as null and FillProperties reads null as 0, so 0 and null are
    ''' not distinguishable after a save.
    ''' </summary>
    Public Property IsPinGenerated() As Short
        Get
            IsPinGenerated = mvarIsPinGenerated
        End Get
        Set(ByVal vData As Short)
            mvarIsPinGenerated = vData
        End Set
    End Property

    Public Property IsPinPrinted() As Short
        Get
            IsPinPrinted = mvarIsPinPrinted
        End Get
        Set(ByVal vData As Short)
            mvarIsPinPrinted = vData
        End Set
    End Property

    Public Property NoofTimesPinPrinted() As Short
        Get
            NoofTimesPinPrinted = mvarNoofTimesPinPrinted
        End Get
        Set(ByVal vData As Short)
            mvarNoofTimesPinPrinted = vData
        End Set
    End Property

    ''' <summary>
    ''' Like the other numeric fields under the zero-to-null rule, a Status of 0 is saved as null
    ''' and reloaded as 0.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vData As Short)
            mvarStatus = vData
        End Set
    End Property

    Public Property LastLogin() As Object
        Get
            LastLogin = mvarLastLogin
        End Get
        Set(ByVal vData As Object)
            mvarLastLogin = vData
        End Set
    End Property

    Public Property EntryDateTime() As Object
        Get
            EntryDateTime = mvarEntryDateTime
        End Get
        Set(ByVal vData As Object)
            mvarEntryDateTime = vData
        End Set
    End Property

    Public Property AuthDateTime() As Object
        Get
            AuthDateTime = mvarAuthDateTime
        End Get
        Set(ByVal vData As Object)
            mvarAuthDateTime = vData
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal vData As Short)
            mvarAuthorised = vData
        End Set
    End Property

    Public Property PinGeneratedOpr() As Integer
        Get
            PinGeneratedOpr = mvarPinGeneratedOpr
        End Get
        Set(ByVal vData As Integer)
            mvarPinGeneratedOpr = vData
        End Set
    End Property

    Public Property PinGeneratedDateTime() As Object
        Get
            PinGeneratedDateTime = mvarPinGeneratedDateTime
        End Get
        Set(ByVal vData As Object)
            mvarPinGeneratedDateTime = vData
        End Set
    End Property

    Public Property PinPrintedOpr() As Integer
        Get
            PinPrintedOpr = mvarPinPrintedOpr
        End Get
        Set(ByVal vData As Integer)
            mvarPinPrintedOpr = vData
        End Set
    End Property

    Public Property PinPrintedDateTime() As Object
        Get
            PinPrintedDateTime = mvarPinPrintedDateTime
        End Get
        Set(ByVal vData As Object)
            mvarPinPrintedDateTime = vData
        End Set
    End Property

    Public Property MName() As String
        Get
            MName = mvarMName
        End Get
        Set(ByVal vData As String)
            mvarMName = vData
        End Set
    End Property

    Public Property OldUserId() As String
        Get
            OldUserId = mvarOldUserId
        End Get
        Set(ByVal Value As String)
            mvarOldUserId = Value
        End Set
    End Property

    Public Property OldPin() As String
        Get
            OldPin = mvarOldPin
        End Get
        Set(ByVal value As String)
            mvarOldPin = value
        End Set
    End Property

    ''' <summary>
    ''' Plain value of the TPin column. It is decrypted on load and encrypted on save in the same
    ''' way as Pin.
    ''' </summary>
    Public Property TPin() As String
        Get
            TPin = mvarTPin
        End Get
        Set(ByVal Value As String)
            mvarTPin = Value
        End Set
    End Property

    Public Property IsTPinChange() As String
        Get
            IsTPinChange = mvarIsTPinChange
        End Get
        Set(ByVal Value As String)
            mvarIsTPinChange = Value
        End Set
    End Property

    Public Property IsTPinGenerated() As Integer
        Get
            IsTPinGenerated = mvarIsTPinGenerated
        End Get
        Set(ByVal Value As Integer)
            mvarIsTPinGenerated = Value
        End Set
    End Property

    Public Property TPinGeneratedOpr() As Long
        Get
            TPinGeneratedOpr = mvarTPinGeneratedOpr
        End Get
        Set(ByVal Value As Long)
            mvarTPinGeneratedOpr = Value
        End Set
    End Property

    Public Property TPinGeneratedDateTime() As Object
        Get
            TPinGeneratedDateTime = mvarTPinGeneratedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarTPinGeneratedDateTime = Value
        End Set
    End Property

    Public Property IsTPinPrinted() As Integer
        Get
            IsTPinPrinted = mvarIsTPinPrinted
        End Get
        Set(ByVal Value As Integer)
            mvarIsTPinPrinted = Value
        End Set
    End Property

    Public Property NoofTimesTPinPrinted() As Integer
        Get
            NoofTimesTPinPrinted = mvarNoofTimesTPinPrinted
        End Get
        Set(ByVal Value As Integer)
            mvarNoofTimesTPinPrinted = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes a Long field as a String. The getter returns CStr of the field, and the setter
    ''' converts with CLng. Setting "12" stores 12, while a non-numeric string raises an
    ''' InvalidCastException. FillProperties assigns either 0 or the column value, which becomes
    ''' text on the way in and a Long again inside.
    ''' </summary>
    Public Property TPinPrintedOpr() As String
        Get
            TPinPrintedOpr = CStr(mvarTPinPrintedOpr)
        End Get
        Set(ByVal Value As String)
            mvarTPinPrintedOpr = CLng(value)
        End Set
    End Property

    Public Property TPinPrintedDateTime() As Object
        Get
            TPinPrintedDateTime = mvarTPinPrintedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarTPinPrintedDateTime = Value
        End Set
    End Property

    Public Property OldTPin() As String
        Get
            OldTPin = mvarOldTPin
        End Get
        Set(ByVal Value As String)
            mvarOldTPin = Value
        End Set
    End Property

    Public Property TPin2() As String
        Get
            TPin2 = mvarTPin2
        End Get
        Set(ByVal Value As String)
            mvarTPin2 = Value
        End Set
    End Property

    Public Property IsTPin2Change() As String
        Get
            IsTPin2Change = mvarIsTPin2Change
        End Get
        Set(ByVal Value As String)
            mvarIsTPin2Change = Value
        End Set
    End Property

    Public Property IsTPin2Generated() As Integer
        Get
            IsTPin2Generated = mvarIsTPin2Generated
        End Get
        Set(ByVal Value As Integer)
            mvarIsTPin2Generated = Value
        End Set
    End Property

    Public Property TPin2GeneratedOpr() As Long
        Get
            TPin2GeneratedOpr = mvarTPin2GeneratedOpr
        End Get
        Set(ByVal Value As Long)
            mvarTPin2GeneratedOpr = Value
        End Set
    End Property

    Public Property TPin2GeneratedDateTime() As Object
        Get
            TPin2GeneratedDateTime = mvarTPin2GeneratedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarTPin2GeneratedDateTime = Value
        End Set
    End Property

    Public Property IsTPin2Printed() As Integer
        Get
            IsTPin2Printed = mvarIsTPin2Printed
        End Get
        Set(ByVal Value As Integer)
            mvarIsTPin2Printed = Value
        End Set
    End Property

    Public Property NoofTimesTPin2Printed() As Integer
        Get
            NoofTimesTPin2Printed = mvarNoofTimesTPin2Printed
        End Get
        Set(ByVal Value As Integer)
            mvarNoofTimesTPin2Printed = Value
        End Set
    End Property

    ''' <summary>
    ''' Same String-over-Long wrapping as TPinPrintedOpr. In FillRs the test TPin2PrintedOpr = 0
    ''' compares this string with a number, which under Option Strict Off converts the string. So
    ''' "0" is written as null.
    ''' </summary>
    Public Property TPin2PrintedOpr() As String
        Get
            TPin2PrintedOpr = CStr(mvarTPin2PrintedOpr)
        End Get
        Set(ByVal Value As String)
            mvarTPin2PrintedOpr = CLng(value)
        End Set
    End Property

    Public Property TPin2PrintedDateTime() As Object
        Get
            TPin2PrintedDateTime = mvarTPin2PrintedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarTPin2PrintedDateTime = Value
        End Set
    End Property

    Public Property OldTPin2() As String
        Get
            OldTPin2 = mvarOldTPin2
        End Get
        Set(ByVal Value As String)
            mvarOldTPin2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Used only as the client IP argument of the history calls in InsertUpdateRecord.
    ''' </summary>
    Public WriteOnly Property ClientIP() As String
        Set(ByVal value As String)
            mvarClientIP = value
        End Set
    End Property

    Public WriteOnly Property TerminalID() As Integer
        Set(ByVal value As Integer)
            mvarTerminalID = value
        End Set
    End Property

    ''' <summary>
    ''' Passed as the working date to every history call made by InsertUpdateRecord; it is not
    ''' written to rsMain.
    ''' </summary>
    Public WriteOnly Property WorkingDate() As Date
        Set(ByVal value As Date)
            mvarWorkingDate = value
        End Set
    End Property
    Public Property EmailPwdRequired() As Short
        Get
            EmailPwdRequired = mvarEmailPwdRequired
        End Get
        Set(ByVal value As Short)
            mvarEmailPwdRequired = value
        End Set
    End Property

    ''' <summary>
    ''' Plain value of the MobPin column. It is decrypted on load and encrypted on save, and is
    ''' compared in Update mode only when Pin or TPin is non-blank.
    ''' </summary>
    Public Property MobPin() As String
        Get
            MobPin = mvarMobPin
        End Get
        Set(ByVal Value As String)
            mvarMobPin = Value
        End Set
    End Property

    Public Property IsMobPinChange() As Short
        Get
            IsMobPinChange = mvarIsMobPinChange
        End Get
        Set(ByVal Value As Short)
            mvarIsMobPinChange = Value
        End Set
    End Property

    Public Property IsMobPinGenerated() As Short
        Get
            IsMobPinGenerated = mvarIsMobPinGenerated
        End Get
        Set(ByVal Value As Short)
            mvarIsMobPinGenerated = Value
        End Set
    End Property

    Public Property IsMobPinPrinted() As Short
        Get
            IsMobPinPrinted = mvarIsMobPinPrinted
        End Get
        Set(ByVal Value As Short)
            mvarIsMobPinPrinted = Value
        End Set
    End Property

    Public Property NoofTimesMobPinPrinted() As Integer
        Get
            NoofTimesMobPinPrinted = mvarNoofTimesMobPinPrinted
        End Get
        Set(ByVal Value As Integer)
            mvarNoofTimesMobPinPrinted = Value
        End Set
    End Property

    Public Property MobPinGeneratedOpr() As Integer
        Get
            MobPinGeneratedOpr = mvarMobPinGeneratedOpr
        End Get
        Set(ByVal Value As Integer)
            mvarMobPinGeneratedOpr = Value
        End Set
    End Property

    Public Property MobPinGeneratedDateTime() As Object
        Get
            MobPinGeneratedDateTime = mvarMobPinGeneratedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarMobPinGeneratedDateTime = Value
        End Set
    End Property

    Public Property MobPinPrintedOpr() As Integer
        Get
            MobPinPrintedOpr = mvarMobPinPrintedOpr
        End Get
        Set(ByVal Value As Integer)
            mvarMobPinPrintedOpr = Value
        End Set
    End Property

    Public Property MobPinPrintedDateTime() As Object
        Get
            MobPinPrintedDateTime = mvarMobPinPrintedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarMobPinPrintedDateTime = Value
        End Set
    End Property

    Public Property MobOldPin() As String
        Get
            MobOldPin = mvarMobOldPin
        End Get
        Set(ByVal Value As String)
            mvarMobOldPin = Value
        End Set
    End Property

    Public Property MobTPin() As String
        Get
            MobTPin = mvarMobTPin
        End Get
        Set(ByVal Value As String)
            mvarMobTPin = Value
        End Set
    End Property

    Public Property IsMobTPinChange() As Short
        Get
            IsMobTPinChange = mvarIsMobTPinChange
        End Get
        Set(ByVal Value As Short)
            mvarIsMobTPinChange = Value
        End Set
    End Property

    Public Property IsMobTPinGenerated() As Short
        Get
            IsMobTPinGenerated = mvarIsMobTPinGenerated
        End Get
        Set(ByVal Value As Short)
            mvarIsMobTPinGenerated = Value
        End Set
    End Property

    Public Property IsMobTPinPrinted() As Short
        Get
            IsMobTPinPrinted = mvarIsMobTPinPrinted
        End Get
        Set(ByVal Value As Short)
            mvarIsMobTPinPrinted = Value
        End Set
    End Property

    Public Property NoofTimesMobTPinPrinted() As Integer
        Get
            NoofTimesMobTPinPrinted = mvarNoofTimesMobTPinPrinted
        End Get
        Set(ByVal Value As Integer)
            mvarNoofTimesMobTPinPrinted = Value
        End Set
    End Property

    Public Property MobTPinGeneratedOpr() As Integer
        Get
            MobTPinGeneratedOpr = mvarMobTPinGeneratedOpr
        End Get
        Set(ByVal Value As Integer)
            mvarMobTPinGeneratedOpr = Value
        End Set
    End Property

    Public Property MobTPinGeneratedDateTime() As Object
        Get
            MobTPinGeneratedDateTime = mvarMobTPinGeneratedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarMobTPinGeneratedDateTime = Value
        End Set
    End Property

    Public Property MobTPinPrintedOpr() As Integer
        Get
            MobTPinPrintedOpr = mvarMobTPinPrintedOpr
        End Get
        Set(ByVal Value As Integer)
            mvarMobTPinPrintedOpr = Value
        End Set
    End Property

    Public Property MobTPinPrintedDateTime() As Object
        Get
            MobTPinPrintedDateTime = mvarMobTPinPrintedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarMobTPinPrintedDateTime = Value
        End Set
    End Property

    Public Property MobOldTPin() As String
        Get
            MobOldTPin = mvarMobOldTPin
        End Get
        Set(ByVal Value As String)
            mvarMobOldTPin = Value
        End Set
    End Property

    Public Property MobTPin2() As String
        Get
            MobTPin2 = mvarMobTPin2
        End Get
        Set(ByVal Value As String)
            mvarMobTPin2 = Value
        End Set
    End Property

    Public Property IsMobTPin2Change() As Short
        Get
            IsMobTPin2Change = mvarIsMobTPin2Change
        End Get
        Set(ByVal Value As Short)
            mvarIsMobTPin2Change = Value
        End Set
    End Property

    Public Property IsMobTPin2Generated() As Short
        Get
            IsMobTPin2Generated = mvarIsMobTPin2Generated
        End Get
        Set(ByVal Value As Short)
            mvarIsMobTPin2Generated = Value
        End Set
    End Property

    Public Property IsMobTPin2Printed() As Short
        Get
            IsMobTPin2Printed = mvarIsMobTPin2Printed
        End Get
        Set(ByVal Value As Short)
            mvarIsMobTPin2Printed = Value
        End Set
    End Property

    Public Property NoofTimesMobTPin2Printed() As Integer
        Get
            NoofTimesMobTPin2Printed = mvarNoofTimesMobTPin2Printed
        End Get
        Set(ByVal Value As Integer)
            mvarNoofTimesMobTPin2Printed = Value
        End Set
    End Property

    Public Property MobTPin2GeneratedOpr() As Integer
        Get
            MobTPin2GeneratedOpr = mvarMobTPin2GeneratedOpr
        End Get
        Set(ByVal Value As Integer)
            mvarMobTPin2GeneratedOpr = Value
        End Set
    End Property

    Public Property MobTPin2GeneratedDateTime() As Object
        Get
            MobTPin2GeneratedDateTime = mvarMobTPin2GeneratedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarMobTPin2GeneratedDateTime = Value
        End Set
    End Property

    Public Property MobTPin2PrintedOpr() As Integer
        Get
            MobTPin2PrintedOpr = mvarMobTPin2PrintedOpr
        End Get
        Set(ByVal Value As Integer)
            mvarMobTPin2PrintedOpr = Value
        End Set
    End Property

    Public Property MobTPin2PrintedDateTime() As Object
        Get
            MobTPin2PrintedDateTime = mvarMobTPin2PrintedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarMobTPin2PrintedDateTime = Value
        End Set
    End Property

    Public Property MobOldTPin2() As String
        Get
            MobOldTPin2 = mvarMobOldTPin2
        End Get
        Set(ByVal Value As String)
            mvarMobOldTPin2 = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs writes this value as held, so a provider id of 0 is stored as 0 rather than as null.
    ''' </summary>
    Public Property CellProviderId() As Short
        Get
            CellProviderId = mvarCellProviderId
        End Get
        Set(ByVal Value As Short)
            mvarCellProviderId = Value
        End Set
    End Property

    Public Property SMSPwdRequired() As Short
        Get
            SMSPwdRequired = mvarSMSPwdRequired
        End Get
        Set(ByVal Value As Short)
            mvarSMSPwdRequired = Value
        End Set
    End Property


    Public Property ThumbTextFIR As String
        Get
            ThumbTextFIR = mvarThumbTextFIR
        End Get
        Set(value As String)
            mvarThumbTextFIR = value
        End Set
    End Property


    Public Property ThumbImpressionReq As Short
        Get
            ThumbImpressionReq = mvarThumbImpressionReq
        End Get
        Set(value As Short)
            mvarThumbImpressionReq = value
        End Set
    End Property


    Public Property ImageCaptchaReq As Short
        Get
            ImageCaptchaReq = mvarImageCaptchaReq
        End Get
        Set(value As Short)
            mvarImageCaptchaReq = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the Object-typed dates, this Date property cannot hold DBNull.Value. FillProperties
    ''' and FillRs therefore convert it through GetDateFromDB and GetDateForDB instead of the IIf
    ''' pattern.
    ''' </summary>
    Public Property DueDate As Date
        Get
            DueDate = mvarDueDate
        End Get
        Set(value As Date)
            mvarDueDate = value
        End Set
    End Property

    Public Property SecurityQuestionReq As Short
        Get
            SecurityQuestionReq = mvarSecurityQuestionReq
        End Get
        Set(value As Short)
            mvarSecurityQuestionReq = value
        End Set
    End Property

    ''' <summary>
    ''' Written back unchanged by FillRs; a null column is read as 0, so a load and save stores 0.
    ''' </summary>
    Public Property VerifiedImageCode As Integer
        Get
            VerifiedImageCode = mvarVerifiedImageCode
        End Get
        Set(value As Integer)
            mvarVerifiedImageCode = value
        End Set
    End Property

    Public Property VerifiedImageText As String
        Get
            VerifiedImageText = mvarVerifiedImageText
        End Get
        Set(value As String)
            mvarVerifiedImageText = value
        End Set
    End Property
    Public Property AddressType As Short
        Get
            AddressType = mvarAddressType
        End Get
        Set(value As Short)
            mvarAddressType = value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so it must run only after a load has left at
    ''' least one row there; both Get methods check Rows.Count first. Null columns become "" for
    ''' strings, 0 for numbers and DBNull.Value for the Object dates, which reverses the mapping
    ''' FillRs uses. A column name missing from the table raises an error that the catch wraps.
    ''' </summary>
    Private Sub FillProperties()
        Const Procname As String = "FillProperties"
        Dim objoldFunctions As Solroza.General.clsFunctions
        Try

            ' One clsFunctions instance serves every Decrypt3Des call below and is released once
            ' the copying is done.
            objoldFunctions = New Solroza.General.clsFunctions
            With rsMain
                ' IIf is a function, so both of its arms are evaluated before one is chosen.
                ' Reading a column has no side effect, so that costs nothing here. Under Option
                ' Strict Off the Object result is converted to the property's type on assignment;
                ' for example, a numeric 5 in Status becomes the Short 5.
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), "", .Rows(0).Item("AcNo"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), "", .Rows(0).Item("BranchCode"))
                FName = IIf(IsDBNull(.Rows(0).Item("FName")), "", .Rows(0).Item("FName"))
                LName = IIf(IsDBNull(.Rows(0).Item("LName")), "", .Rows(0).Item("LName"))
                Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                AlphaUserId = IIf(IsDBNull(.Rows(0).Item("AlphaUserId")), "", .Rows(0).Item("AlphaUserId"))
                ' A null NumUserId becomes 0 here, and FillRs writes it back unchanged, so a load
                ' followed by a save turns that null into 0.
                NumUserId = IIf(IsDBNull(.Rows(0).Item("NumUserId")), 0, .Rows(0).Item("NumUserId"))
                UserId = IIf(IsDBNull(.Rows(0).Item("UserId")), "", .Rows(0).Item("UserId"))
                CustID = IIf(IsDBNull(.Rows(0).Item("CustId")), 0, .Rows(0).Item("CustId"))
                RunningCustId = IIf(IsDBNull(.Rows(0).Item("RunningCustId")), 0, .Rows(0).Item("RunningCustId"))
                House = IIf(IsDBNull(.Rows(0).Item("House")), "", .Rows(0).Item("House"))
                Street = IIf(IsDBNull(.Rows(0).Item("Street")), "", .Rows(0).Item("Street"))
                Area = IIf(IsDBNull(.Rows(0).Item("Area")), "", .Rows(0).Item("Area"))
                City = IIf(IsDBNull(.Rows(0).Item("City")), "", .Rows(0).Item("City"))
                State = IIf(IsDBNull(.Rows(0).Item("State")), "", .Rows(0).Item("State"))
                PinCode = IIf(IsDBNull(.Rows(0).Item("PinCode")), "", .Rows(0).Item("PinCode"))
                Mobile = IIf(IsDBNull(.Rows(0).Item("Mobile")), "", .Rows(0).Item("Mobile"))
                email = IIf(IsDBNull(.Rows(0).Item("Email")), "", .Rows(0).Item("Email"))
                IsPinChange = IIf(IsDBNull(.Rows(0).Item("IsPinChange")), "", .Rows(0).Item("IsPinChange"))
                UsrType = IIf(IsDBNull(.Rows(0).Item("UsrType")), "", .Rows(0).Item("UsrType"))
                IsActive = IIf(IsDBNull(.Rows(0).Item("IsActive")), "", .Rows(0).Item("IsActive"))
                PrimUser = IIf(IsDBNull(.Rows(0).Item("PrimUser")), "", .Rows(0).Item("PrimUser"))
                ' Operator ids read as 0 when null are written back as null by FillRs, so these
                ' columns keep their null across a save.
                EntryOperator = IIf(IsDBNull(.Rows(0).Item("EntryOperator")), 0, .Rows(0).Item("EntryOperator"))
                AuthOperator = IIf(IsDBNull(.Rows(0).Item("AuthOperator")), 0, .Rows(0).Item("AuthOperator"))
                IsPinGenerated = IIf(IsDBNull(.Rows(0).Item("IsPinGenerated")), 0, .Rows(0).Item("IsPinGenerated"))
                IsPinPrinted = IIf(IsDBNull(.Rows(0).Item("IsPinPrinted")), 0, .Rows(0).Item("IsPinPrinted"))
                NoofTimesPinPrinted = IIf(IsDBNull(.Rows(0).Item("NoofTimesPinPrinted")), 0, .Rows(0).Item("NoofTimesPinPrinted"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                ' Date columns keep DBNull.Value when null rather than taking a default date.
                ' FillRs's IsDate test then rejects them and writes null again.
                LastLogin = IIf(IsDBNull(.Rows(0).Item("LastLogin")), DBNull.Value, .Rows(0).Item("LastLogin"))
                EntryDateTime = IIf(IsDBNull(.Rows(0).Item("EntryDateTime")), DBNull.Value, .Rows(0).Item("EntryDateTime"))
                AuthDateTime = IIf(IsDBNull(.Rows(0).Item("AuthDateTime")), DBNull.Value, .Rows(0).Item("AuthDateTime"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                PinGeneratedOpr = IIf(IsDBNull(.Rows(0).Item("PinGeneratedOpr")), 0, .Rows(0).Item("PinGeneratedOpr"))
                PinGeneratedDateTime = IIf(IsDBNull(.Rows(0).Item("PinGeneratedDateTime")), DBNull.Value, .Rows(0).Item("PinGeneratedDateTime"))
                PinPrintedOpr = IIf(IsDBNull(.Rows(0).Item("PinPrintedOpr")), 0, .Rows(0).Item("PinPrintedOpr"))
                PinPrintedDateTime = IIf(IsDBNull(.Rows(0).Item("PinPrintedDateTime")), DBNull.Value, .Rows(0).Item("PinPrintedDateTime"))
                MName = IIf(IsDBNull(.Rows(0).Item("MName")), "", .Rows(0).Item("MName"))
                ' The outer If keeps Decrypt3Des away from null or blank columns, because the IIf
                ' in the Else branch would evaluate its decrypt arm even when its own null test is
                ' true. Trim on a DBNull would fail with a cast error, but OrElse stops once
                ' IsDBNull is True.
                If (IsDBNull(.Rows(0).Item("Pin")) OrElse Trim(.Rows(0).Item("Pin")) = "") Then
                    Pin = ""
                Else
                    Pin = IIf(IsDBNull(.Rows(0).Item("Pin")), "", objoldFunctions.Decrypt3Des(.Rows(0).Item("Pin"), Solroza.General.clsFunctions.eSoftware.General))
                End If
                IsTPinChange = IIf(IsDBNull(.Rows(0).Item("IsTPinChange")), "", .Rows(0).Item("IsTPinChange"))
                IsTPinGenerated = IIf(IsDBNull(.Rows(0).Item("IsTPinGenerated")), 0, .Rows(0).Item("IsTPinGenerated"))
                TPinGeneratedOpr = IIf(IsDBNull(.Rows(0).Item("TPinGeneratedOpr")), 0, .Rows(0).Item("TPinGeneratedOpr"))
                TPinGeneratedDateTime = IIf(IsDBNull(.Rows(0).Item("TPinGeneratedDateTime")), DBNull.Value, .Rows(0).Item("TPinGeneratedDateTime"))
                IsTPinPrinted = IIf(IsDBNull(.Rows(0).Item("IsTPinPrinted")), 0, .Rows(0).Item("IsTPinPrinted"))
                NoofTimesTPinPrinted = IIf(IsDBNull(.Rows(0).Item("NoofTimesTPinPrinted")), 0, .Rows(0).Item("NoofTimesTPinPrinted"))
                ' This assignment passes through the String property, so the column value is
                ' turned into text and then back into a Long by CLng.
                TPinPrintedOpr = IIf(IsDBNull(.Rows(0).Item("TPinPrintedOpr")), 0, .Rows(0).Item("TPinPrintedOpr"))
                TPinPrintedDateTime = IIf(IsDBNull(.Rows(0).Item("TPinPrintedDateTime")), DBNull.Value, .Rows(0).Item("TPinPrintedDateTime"))
                If (IsDBNull(.Rows(0).Item("TPin")) OrElse Trim(.Rows(0).Item("TPin")) = "") Then
                    TPin = ""
                Else
                    TPin = IIf(IsDBNull(.Rows(0).Item("TPin")), "", objoldFunctions.Decrypt3Des(.Rows(0).Item("TPin"), Solroza.General.clsFunctions.eSoftware.General))
                End If

                If (IsDBNull(.Rows(0).Item("OldTPin")) OrElse Trim(.Rows(0).Item("OldTPin")) = "") Then
                    OldTPin = ""
                End If
                EmailPwdRequired = IIf(IsDBNull(.Rows(0).Item("EmailPwdRequired")), 0, .Rows(0).Item("EmailPwdRequired"))

                IsTPin2Change = IIf(IsDBNull(.Rows(0).Item("IsTPin2Change")), "", .Rows(0).Item("IsTPin2Change"))
                IsTPin2Generated = IIf(IsDBNull(.Rows(0).Item("IsTPin2Generated")), 0, .Rows(0).Item("IsTPin2Generated"))
                TPin2GeneratedOpr = IIf(IsDBNull(.Rows(0).Item("TPin2GeneratedOpr")), 0, .Rows(0).Item("TPin2GeneratedOpr"))
                TPin2GeneratedDateTime = IIf(IsDBNull(.Rows(0).Item("TPin2GeneratedDateTime")), DBNull.Value, .Rows(0).Item("TPin2GeneratedDateTime"))
                IsTPin2Printed = IIf(IsDBNull(.Rows(0).Item("IsTPin2Printed")), 0, .Rows(0).Item("IsTPin2Printed"))
                NoofTimesTPin2Printed = IIf(IsDBNull(.Rows(0).Item("NoofTimesTPin2Printed")), 0, .Rows(0).Item("NoofTimesTPin2Printed"))
                TPin2PrintedOpr = IIf(IsDBNull(.Rows(0).Item("TPin2PrintedOpr")), 0, .Rows(0).Item("TPin2PrintedOpr"))
                TPin2PrintedDateTime = IIf(IsDBNull(.Rows(0).Item("TPin2PrintedDateTime")), DBNull.Value, .Rows(0).Item("TPin2PrintedDateTime"))
                If (IsDBNull(.Rows(0).Item("TPin2")) OrElse Trim(.Rows(0).Item("TPin2")) = "") Then
                    TPin2 = ""
                Else
                    ' Decrypts directly without an IIf, since the outer If has already ruled out
                    ' null and blank values.
                    TPin2 = objoldFunctions.Decrypt3Des(.Rows(0).Item("TPin2"), Solroza.General.clsFunctions.eSoftware.General)
                End If
                If (IsDBNull(.Rows(0).Item("OldTPin2")) OrElse Trim(.Rows(0).Item("OldTPin2")) = "") Then
                    OldTPin2 = ""
                End If

                ' The mobile flags are Short, so a null column becomes 0 here rather than the
                ' blank string used for IsPinChange and IsTPinChange.
                IsMobPinChange = IIf(IsDBNull(.Rows(0).Item("IsMobPinChange")), 0, .Rows(0).Item("IsMobPinChange"))
                IsMobPinGenerated = IIf(IsDBNull(.Rows(0).Item("IsMobPinGenerated")), 0, .Rows(0).Item("IsMobPinGenerated"))
                MobPinGeneratedOpr = IIf(IsDBNull(.Rows(0).Item("MobPinGeneratedOpr")), 0, .Rows(0).Item("MobPinGeneratedOpr"))
                MobPinGeneratedDateTime = IIf(IsDBNull(.Rows(0).Item("MobPinGeneratedDateTime")), DBNull.Value, .Rows(0).Item("MobPinGeneratedDateTime"))
                IsMobPinPrinted = IIf(IsDBNull(.Rows(0).Item("IsMobPinPrinted")), 0, .Rows(0).Item("IsMobPinPrinted"))
                NoofTimesMobPinPrinted = IIf(IsDBNull(.Rows(0).Item("NoofTimesMobPinPrinted")), 0, .Rows(0).Item("NoofTimesMobPinPrinted"))
                MobPinPrintedOpr = IIf(IsDBNull(.Rows(0).Item("MobPinPrintedOpr")), 0, .Rows(0).Item("MobPinPrintedOpr"))
                MobPinPrintedDateTime = IIf(IsDBNull(.Rows(0).Item("MobPinPrintedDateTime")), DBNull.Value, .Rows(0).Item("MobPinPrintedDateTime"))
                If (IsDBNull(.Rows(0).Item("MobPin")) OrElse Trim(.Rows(0).Item("MobPin")) = "") Then
                    MobPin = ""
                Else
                    MobPin = IIf(IsDBNull(.Rows(0).Item("MobPin")), "", objoldFunctions.Decrypt3Des(.Rows(0).Item("MobPin"), Solroza.General.clsFunctions.eSoftware.General))
                End If

                If (IsDBNull(.Rows(0).Item("MobOldPin")) OrElse Trim(.Rows(0).Item("MobOldPin")) = "") Then
                    MobOldPin = ""
                End If

                IsMobTPinChange = IIf(IsDBNull(.Rows(0).Item("IsMobTPinChange")), 0, .Rows(0).Item("IsMobTPinChange"))
                IsMobTPinGenerated = IIf(IsDBNull(.Rows(0).Item("IsMobTPinGenerated")), 0, .Rows(0).Item("IsMobTPinGenerated"))
                MobTPinGeneratedOpr = IIf(IsDBNull(.Rows(0).Item("MobTPinGeneratedOpr")), 0, .Rows(0).Item("MobTPinGeneratedOpr"))
                MobTPinGeneratedDateTime = IIf(IsDBNull(.Rows(0).Item("MobTPinGeneratedDateTime")), DBNull.Value, .Rows(0).Item("MobTPinGeneratedDateTime"))
                IsMobTPinPrinted = IIf(IsDBNull(.Rows(0).Item("IsMobTPinPrinted")), 0, .Rows(0).Item("IsMobTPinPrinted"))
                NoofTimesMobTPinPrinted = IIf(IsDBNull(.Rows(0).Item("NoofTimesMobTPinPrinted")), 0, .Rows(0).Item("NoofTimesMobTPinPrinted"))
                MobTPinPrintedOpr = IIf(IsDBNull(.Rows(0).Item("MobTPinPrintedOpr")), 0, .Rows(0).Item("MobTPinPrintedOpr"))
                MobTPinPrintedDateTime = IIf(IsDBNull(.Rows(0).Item("MobTPinPrintedDateTime")), DBNull.Value, .Rows(0).Item("MobTPinPrintedDateTime"))
                If (IsDBNull(.Rows(0).Item("MobTPin")) OrElse Trim(.Rows(0).Item("MobTPin")) = "") Then
                    MobTPin = ""
                Else
                    MobTPin = IIf(IsDBNull(.Rows(0).Item("MobTPin")), "", objoldFunctions.Decrypt3Des(.Rows(0).Item("MobTPin"), Solroza.General.clsFunctions.eSoftware.General))
                End If
                If (IsDBNull(.Rows(0).Item("MobOldTPin")) OrElse Trim(.Rows(0).Item("MobOldTPin")) = "") Then
                    MobOldTPin = ""
                End If

                IsMobTPin2Change = IIf(IsDBNull(.Rows(0).Item("IsMobTPin2Change")), 0, .Rows(0).Item("IsMobTPin2Change"))
                IsMobTPin2Generated = IIf(IsDBNull(.Rows(0).Item("IsMobTPin2Generated")), 0, .Rows(0).Item("IsMobTPin2Generated"))
                MobTPin2GeneratedOpr = IIf(IsDBNull(.Rows(0).Item("MobTPin2GeneratedOpr")), 0, .Rows(0).Item("MobTPin2GeneratedOpr"))
                MobTPin2GeneratedDateTime = IIf(IsDBNull(.Rows(0).Item("MobTPin2GeneratedDateTime")), DBNull.Value, .Rows(0).Item("MobTPin2GeneratedDateTime"))
                IsMobTPin2Printed = IIf(IsDBNull(.Rows(0).Item("IsMobTPin2Printed")), 0, .Rows(0).Item("IsMobTPin2Printed"))
                NoofTimesMobTPin2Printed = IIf(IsDBNull(.Rows(0).Item("NoofTimesMobTPin2Printed")), 0, .Rows(0).Item("NoofTimesMobTPin2Printed"))
                MobTPin2PrintedOpr = IIf(IsDBNull(.Rows(0).Item("MobTPin2PrintedOpr")), 0, .Rows(0).Item("MobTPin2PrintedOpr"))
                MobTPin2PrintedDateTime = IIf(IsDBNull(.Rows(0).Item("MobTPin2PrintedDateTime")), DBNull.Value, .Rows(0).Item("MobTPin2PrintedDateTime"))
                If (IsDBNull(.Rows(0).Item("MobTPin2")) OrElse Trim(.Rows(0).Item("MobTPin2")) = "") Then
                    MobTPin2 = ""
                Else
                    MobTPin2 = IIf(IsDBNull(.Rows(0).Item("MobTPin2")), "", objoldFunctions.Decrypt3Des(.Rows(0).Item("MobTPin2"), Solroza.General.clsFunctions.eSoftware.General))
                End If
                If (IsDBNull(.Rows(0).Item("MobOldTPin2")) OrElse Trim(.Rows(0).Item("MobOldTPin2")) = "") Then
                    MobOldTPin2 = ""
                End If
                CellProviderId = IIf(IsDBNull(.Rows(0).Item("CellProviderId")), 0, .Rows(0).Item("CellProviderId"))
                SMSPwdRequired = IIf(IsDBNull(.Rows(0).Item("SMSPwdRequired")), 0, .Rows(0).Item("SMSPwdRequired"))

                ' ThumbTextFIR and the flags after it are written back unchanged by FillRs. A null
                ' ThumbImpressionReq read here as 0 is therefore saved as 0.
                ThumbTextFIR = IIf(IsDBNull(.Rows(0).Item("ThumbTextFIR")), "", .Rows(0).Item("ThumbTextFIR"))
                ThumbImpressionReq = IIf(IsDBNull(.Rows(0).Item("ThumbImpressionReq")), 0, .Rows(0).Item("ThumbImpressionReq"))
                ImageCaptchaReq = IIf(IsDBNull(.Rows(0).Item("ImageCaptchaReq")), 0, .Rows(0).Item("ImageCaptchaReq"))


                DueDate = GetDateFromDB(.Rows(0).Item("DueDate"))

                SecurityQuestionReq = IIf(IsDBNull(.Rows(0).Item("SecurityQuestionReq")), 0, .Rows(0).Item("SecurityQuestionReq"))
                VerifiedImageCode = IIf(IsDBNull(.Rows(0).Item("VerifiedImageCode")), 0, .Rows(0).Item("VerifiedImageCode"))
                VerifiedImageText = IIf(IsDBNull(.Rows(0).Item("VerifiedImageText")), "", .Rows(0).Item("VerifiedImageText"))
                AddressType = IIf(IsDBNull(.Rows(0).Item("AddressType")), 0, .Rows(0).Item("AddressType"))

            End With
            objoldFunctions = Nothing

        Catch ex As Exception
            ' Any failure here, such as a missing column or a Decrypt3Des error, is rethrown as
            ' whatever LANVOVEXError builds from the exception, Procname and g_modName.
            Throw LANVOVEXError(ex, Procname, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties. It copies each property into row 0 of rsMain, turns blank strings
    ''' and zero numbers into DBNull.Value, keeps only values IsDate accepts for the Object dates,
    ''' and encrypts non-blank pin values with Encrypt3Des. InsertUpdateRecord calls it after taking
    ''' its old-pin snapshot, because the writes here replace the stored encrypted pins in row 0.
    ''' </summary>
    Private Sub FillRs()
        Const Procname As String = "FillRs"
        Dim objoldFunctions As Solroza.General.clsFunctions
        Try
            objoldFunctions = New Solroza.General.clsFunctions
            With rsMain
                ' For example, AcNo = "" stores DBNull.Value and AcNo = "X1" stores "X1".
                ' FillProperties later reads the null back as "".
                .Rows(0).Item("AcNo") = IIf(AcNo = "", DBNull.Value, AcNo)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = "", DBNull.Value, BranchCode)
                .Rows(0).Item("FName") = IIf(FName = "", DBNull.Value, FName)
                .Rows(0).Item("LName") = IIf(LName = "", DBNull.Value, LName)
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0).Item("AlphaUserId") = IIf(AlphaUserId = "", DBNull.Value, AlphaUserId)
                .Rows(0).Item("NumUserId") = NumUserId
                .Rows(0).Item("UserId") = IIf(UserId = "", DBNull.Value, UserId)
                .Rows(0).Item("CustId") = IIf(CustID = 0, DBNull.Value, CustID)
                .Rows(0).Item("RunningCustId") = IIf(RunningCustId = 0, DBNull.Value, RunningCustId)
                .Rows(0).Item("House") = IIf(House = "", DBNull.Value, House)
                .Rows(0).Item("Street") = IIf(Street = "", DBNull.Value, Street)
                .Rows(0).Item("Area") = IIf(Area = "", DBNull.Value, Area)
                .Rows(0).Item("City") = IIf(City = "", DBNull.Value, City)
                .Rows(0).Item("State") = IIf(State = "", DBNull.Value, State)
                .Rows(0).Item("PinCode") = IIf(PinCode = "", DBNull.Value, PinCode)
                .Rows(0).Item("Mobile") = IIf(Mobile = "", DBNull.Value, Mobile)
                .Rows(0).Item("Email") = IIf(email = "", DBNull.Value, email)
                .Rows(0).Item("IsPinChange") = IIf(IsPinChange = "", DBNull.Value, IsPinChange)
                .Rows(0).Item("UsrType") = IIf(UsrType = "", DBNull.Value, UsrType)
                .Rows(0).Item("IsActive") = IIf(IsActive = "", DBNull.Value, IsActive)
                .Rows(0).Item("PrimUser") = IIf(PrimUser = "", DBNull.Value, PrimUser)
                ' Under the zero-to-null rule a real value of 0 cannot be stored in these columns.
                ' An EntryOperator of 0, for instance, is saved as null and reloaded as 0.
                .Rows(0).Item("EntryOperator") = IIf(EntryOperator = 0, DBNull.Value, EntryOperator)
                .Rows(0).Item("AuthOperator") = IIf(AuthOperator = 0, DBNull.Value, AuthOperator)
                .Rows(0).Item("IsPinGenerated") = IIf(IsPinGenerated = 0, DBNull.Value, IsPinGenerated)
                .Rows(0).Item("IsPinPrinted") = IIf(IsPinPrinted = 0, DBNull.Value, IsPinPrinted)
                .Rows(0).Item("NoofTimesPinPrinted") = IIf(NoofTimesPinPrinted = 0, DBNull.Value, NoofTimesPinPrinted)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                ' IsDate accepts Date values and strings that parse as dates. DBNull.Value and
                ' Nothing both fail the test and are saved as null.
                .Rows(0).Item("LastLogin") = IIf(IsDate(LastLogin), LastLogin, DBNull.Value)
                .Rows(0).Item("EntryDateTime") = IIf(IsDate(EntryDateTime), EntryDateTime, DBNull.Value)
                .Rows(0).Item("AuthDateTime") = IIf(IsDate(AuthDateTime), AuthDateTime, DBNull.Value)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0).Item("PinGeneratedOpr") = IIf(PinGeneratedOpr = 0, DBNull.Value, PinGeneratedOpr)
                .Rows(0).Item("PinGeneratedDateTime") = IIf(IsDate(PinGeneratedDateTime), PinGeneratedDateTime, DBNull.Value)
                .Rows(0).Item("PinPrintedOpr") = IIf(PinPrintedOpr = 0, DBNull.Value, PinPrintedOpr)
                .Rows(0).Item("PinPrintedDateTime") = IIf(IsDate(PinPrintedDateTime), PinPrintedDateTime, DBNull.Value)
                .Rows(0).Item("MName") = IIf(MName = "", DBNull.Value, MName)
                ' Trim of a blank or Nothing string gives "", so both produce a null column, and
                ' IsDBNull on a String property is False for any string value. DataTable column
                ' lookup ignores case, so "PIN" and "Pin" address the same column.
                If (IsDBNull(Pin) OrElse Trim(Pin) = "") Then
                    .Rows(0).Item("PIN") = DBNull.Value
                Else
                    .Rows(0).Item("Pin") = objoldFunctions.Encrypt3Des(Pin, Solroza.General.clsFunctions.eSoftware.General)
                End If
                .Rows(0).Item("OldUserId") = IIf(OldUserId = "", DBNull.Value, OldUserId)
                If (IsDBNull(Pin) Or Trim(Pin) = "") Then
                    .Rows(0).Item("PIN") = DBNull.Value
                Else
                    .Rows(0).Item("Pin") = objoldFunctions.Encrypt3Des(Pin, Solroza.General.clsFunctions.eSoftware.General)
                End If

                ' OldPin is encrypted the same way before storage, and a blank value clears the
                ' column.
                If (IsDBNull(OldPin) Or Trim(OldPin) = "") Then
                    .Rows(0).Item("OldPIN") = DBNull.Value
                Else
                    .Rows(0).Item("OldPin") = objoldFunctions.Encrypt3Des(OldPin, Solroza.General.clsFunctions.eSoftware.General)
                End If
                .Rows(0).Item("IsTPinChange") = IIf(IsTPinChange = "", DBNull.Value, IsTPinChange)
                .Rows(0).Item("IsTPinGenerated") = IIf(IsTPinGenerated = 0, DBNull.Value, IsTPinGenerated)
                .Rows(0).Item("TPinGeneratedOpr") = IIf(TPinGeneratedOpr = 0, DBNull.Value, TPinGeneratedOpr)
                .Rows(0).Item("TPinGeneratedDateTime") = IIf(IsDate(TPinGeneratedDateTime), TPinGeneratedDateTime, DBNull.Value)
                .Rows(0).Item("IsTPinPrinted") = IIf(IsTPinPrinted = 0, DBNull.Value, IsTPinPrinted)
                .Rows(0).Item("NoofTimesTPinPrinted") = IIf(NoofTimesTPinPrinted = 0, DBNull.Value, NoofTimesTPinPrinted)
                .Rows(0).Item("TPinPrintedOpr") = IIf(TPinPrintedOpr = 0, DBNull.Value, TPinPrintedOpr)
                .Rows(0).Item("TPinPrintedDateTime") = IIf(IsDate(TPinPrintedDateTime), TPinPrintedDateTime, DBNull.Value)
                ' Or evaluates both sides. That is harmless here because Trim on a String property
                ' returns "" for Nothing, unlike the DBNull case in FillProperties.
                If (IsDBNull(TPin) Or Trim(TPin) = "") Then
                    .Rows(0).Item("TPIN") = DBNull.Value
                Else
                    .Rows(0).Item("TPin") = objoldFunctions.Encrypt3Des(TPin, Solroza.General.clsFunctions.eSoftware.General)
                End If
                If (IsDBNull(OldTPin) Or Trim(OldTPin) = "") Then
                    .Rows(0).Item("OldTPIN") = DBNull.Value
                Else
                    .Rows(0).Item("OldTPin") = objoldFunctions.Encrypt3Des(OldTPin, Solroza.General.clsFunctions.eSoftware.General)
                End If

                .Rows(0).Item("IsTPin2Change") = IIf(IsTPin2Change = "", DBNull.Value, IsTPin2Change)
                .Rows(0).Item("IsTPin2Generated") = IIf(IsTPin2Generated = 0, DBNull.Value, IsTPin2Generated)
                .Rows(0).Item("TPin2GeneratedOpr") = IIf(TPin2GeneratedOpr = 0, DBNull.Value, TPin2GeneratedOpr)
                .Rows(0).Item("TPin2GeneratedDateTime") = IIf(IsDate(TPin2GeneratedDateTime), TPin2GeneratedDateTime, DBNull.Value)
                .Rows(0).Item("IsTPin2Printed") = IIf(IsTPin2Printed = 0, DBNull.Value, IsTPin2Printed)
                .Rows(0).Item("NoofTimesTPin2Printed") = IIf(NoofTimesTPin2Printed = 0, DBNull.Value, NoofTimesTPin2Printed)
                .Rows(0).Item("TPin2PrintedOpr") = IIf(TPin2PrintedOpr = 0, DBNull.Value, TPin2PrintedOpr)
                .Rows(0).Item("TPin2PrintedDateTime") = IIf(IsDate(TPin2PrintedDateTime), TPin2PrintedDateTime, DBNull.Value)
                If (IsDBNull(TPin2) Or Trim(TPin2) = "") Then
                    .Rows(0).Item("TPIN2") = DBNull.Value
                Else
                    .Rows(0).Item("TPin2") = objoldFunctions.Encrypt3Des(TPin2, Solroza.General.clsFunctions.eSoftware.General)
                End If
                If (IsDBNull(OldTPin2) Or Trim(OldTPin2) = "") Then
                    .Rows(0).Item("OldTPIN2") = DBNull.Value
                Else
                    .Rows(0).Item("OldTPin2") = objoldFunctions.Encrypt3Des(OldTPin2, Solroza.General.clsFunctions.eSoftware.General)
                End If

                ' The mobile flags and operator ids follow the same zero-to-null rule as the other
                ' Short and Integer fields.
                .Rows(0).Item("IsMobPinChange") = IIf(IsMobPinChange = 0, DBNull.Value, IsMobPinChange)
                .Rows(0).Item("IsMobPinGenerated") = IIf(IsMobPinGenerated = 0, DBNull.Value, IsMobPinGenerated)
                .Rows(0).Item("MobPinGeneratedOpr") = IIf(MobPinGeneratedOpr = 0, DBNull.Value, MobPinGeneratedOpr)
                .Rows(0).Item("MobPinGeneratedDateTime") = IIf(IsDate(MobPinGeneratedDateTime), MobPinGeneratedDateTime, DBNull.Value)
                .Rows(0).Item("IsMobPinPrinted") = IIf(IsMobPinPrinted = 0, DBNull.Value, IsMobPinPrinted)
                .Rows(0).Item("NoofTimesMobPinPrinted") = IIf(NoofTimesMobPinPrinted = 0, DBNull.Value, NoofTimesMobPinPrinted)
                .Rows(0).Item("MobPinPrintedOpr") = IIf(MobPinPrintedOpr = 0, DBNull.Value, MobPinPrintedOpr)
                .Rows(0).Item("MobPinPrintedDateTime") = IIf(IsDate(MobPinPrintedDateTime), MobPinPrintedDateTime, DBNull.Value)
                ' Each mobile pin and its old value are encrypted into their own column, or set to
                ' null when blank, mirroring the decrypt steps in FillProperties.
                If (IsDBNull(MobPin) Or Trim(MobPin) = "") Then
                    .Rows(0).Item("MobPin") = DBNull.Value
                Else
                    .Rows(0).Item("MobPin") = objoldFunctions.Encrypt3Des(MobPin, Solroza.General.clsFunctions.eSoftware.General)
                End If

                If (IsDBNull(MobOldPin) Or Trim(MobOldPin) = "") Then
                    .Rows(0).Item("MobOldPin") = DBNull.Value
                Else
                    .Rows(0).Item("MobOldPin") = objoldFunctions.Encrypt3Des(MobOldPin, Solroza.General.clsFunctions.eSoftware.General)
                End If

                .Rows(0).Item("IsMobTPinChange") = IIf(IsMobTPinChange = 0, DBNull.Value, IsMobTPinChange)
                .Rows(0).Item("IsMobTPinGenerated") = IIf(IsMobTPinGenerated = 0, DBNull.Value, IsMobTPinGenerated)
                .Rows(0).Item("MobTPinGeneratedOpr") = IIf(MobTPinGeneratedOpr = 0, DBNull.Value, MobTPinGeneratedOpr)
                .Rows(0).Item("MobTPinGeneratedDateTime") = IIf(IsDate(MobTPinGeneratedDateTime), MobTPinGeneratedDateTime, DBNull.Value)
                .Rows(0).Item("IsMobTPinPrinted") = IIf(IsMobTPinPrinted = 0, DBNull.Value, IsMobTPinPrinted)
                .Rows(0).Item("NoofTimesMobTPinPrinted") = IIf(NoofTimesMobTPinPrinted = 0, DBNull.Value, NoofTimesMobTPinPrinted)
                .Rows(0).Item("MobTPinPrintedOpr") = IIf(MobTPinPrintedOpr = 0, DBNull.Value, MobTPinPrintedOpr)
                .Rows(0).Item("MobTPinPrintedDateTime") = IIf(IsDate(MobTPinPrintedDateTime), MobTPinPrintedDateTime, DBNull.Value)
                If (IsDBNull(MobTPin) Or Trim(MobTPin) = "") Then
                    .Rows(0).Item("MobTPin") = DBNull.Value
                Else
                    .Rows(0).Item("MobTPin") = objoldFunctions.Encrypt3Des(MobTPin, Solroza.General.clsFunctions.eSoftware.General)
                End If

                If (IsDBNull(MobOldTPin) Or Trim(MobOldTPin) = "") Then
                    .Rows(0).Item("MobOldTPin") = DBNull.Value
                Else
                    .Rows(0).Item("MobOldTPin") = objoldFunctions.Encrypt3Des(MobOldTPin, Solroza.General.clsFunctions.eSoftware.General)
                End If

                .Rows(0).Item("IsMobTPin2Change") = IIf(IsMobTPin2Change = 0, DBNull.Value, IsMobTPin2Change)
                .Rows(0).Item("IsMobTPin2Generated") = IIf(IsMobTPin2Generated = 0, DBNull.Value, IsMobTPin2Generated)
                .Rows(0).Item("MobTPin2GeneratedOpr") = IIf(MobTPin2GeneratedOpr = 0, DBNull.Value, MobTPin2GeneratedOpr)
                .Rows(0).Item("MobTPin2GeneratedDateTime") = IIf(IsDate(MobTPin2GeneratedDateTime), MobTPin2GeneratedDateTime, DBNull.Value)
                .Rows(0).Item("IsMobTPin2Printed") = IIf(IsMobTPin2Printed = 0, DBNull.Value, IsMobTPin2Printed)
                .Rows(0).Item("NoofTimesMobTPin2Printed") = IIf(NoofTimesMobTPin2Printed = 0, DBNull.Value, NoofTimesMobTPin2Printed)
                .Rows(0).Item("MobTPin2PrintedOpr") = IIf(MobTPin2PrintedOpr = 0, DBNull.Value, MobTPin2PrintedOpr)
                .Rows(0).Item("MobTPin2PrintedDateTime") = IIf(IsDate(MobTPin2PrintedDateTime), MobTPin2PrintedDateTime, DBNull.Value)
                If (IsDBNull(MobTPin2) Or Trim(MobTPin2) = "") Then
                    .Rows(0).Item("MobTPin2") = DBNull.Value
                Else
                    .Rows(0).Item("MobTPin2") = objoldFunctions.Encrypt3Des(MobTPin2, Solroza.General.clsFunctions.eSoftware.General)
                End If

                If (IsDBNull(MobOldTPin2) Or Trim(MobOldTPin2) = "") Then
                    .Rows(0).Item("MobOldTPin2") = DBNull.Value
                Else
                    .Rows(0).Item("MobOldTPin2") = objoldFunctions.Encrypt3Des(MobOldTPin2, Solroza.General.clsFunctions.eSoftware.General)
                End If

                ' From here on the values are written as held, with no blank or zero mapping, so 0
                ' reaches these columns as 0.
                .Rows(0).Item("CellProviderId") = CellProviderId
                .Rows(0).Item("SMSPwdRequired") = SMSPwdRequired

                .Rows(0).Item("ThumbTextFIR") = ThumbTextFIR
                .Rows(0).Item("ThumbImpressionReq") = ThumbImpressionReq
                .Rows(0).Item("ImageCaptchaReq") = ImageCaptchaReq
                ' GetDateForDB converts the Date property into the value stored in the DueDate
                ' column.
                .Rows(0).Item("DueDate") = GetDateForDB(DueDate)
                .Rows(0).Item("SecurityQuestionReq") = SecurityQuestionReq
                .Rows(0).Item("VerifiedImageCode") = VerifiedImageCode
                .Rows(0).Item("VerifiedImageText") = VerifiedImageText
                .Rows(0).Item("AddressType") = AddressType
            End With
            objoldFunctions = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for pUserID. When that result has a row, it
    ''' fills the properties from the first row and returns True. With no rows it returns False and
    ''' leaves every property as it was, but rsMain now holds the empty result, so an Update save
    ''' afterwards would find no row 0.
    ''' </summary>
    Public Function GetRecord(ByVal pUserID As String) As Boolean
        Const Procname As String = "GetRecord"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            ' rsMain is replaced before the row check, so even a lookup that finds nothing
            ' discards any previously loaded record.
            rsMain = objData.GetRecord(pUserID)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Works like GetRecord but looks the user up by customer id. The parameter is a Long while the
    ''' CustID property is a Double.
    ''' </summary>
    Public Function GetRecordByCustID(ByVal pCustID As Long) As Boolean
        Const Procname As String = "GetRecordByCustID"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            rsMain = objData.GetRecordByCustID(pCustID)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByCustID = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through dIBUserMaster. After a successful save, it writes one pin
    ''' history entry for each pin column whose encrypted value changed. Insert mode reloads rsMain
    ''' and adds a fresh row. Update mode works on the row 0 left by an earlier GetRecord or
    ''' GetRecordByCustID, whose stored pins form the old side of the comparison.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const Procname As String = "InsertUpdateRecord"
        Dim objData As dIBUserMaster
        ' These local Booleans shadow the properties of the same names for the rest of this
        ' method, so the checks below read the locals. FillRs is a separate method and still reads
        ' the properties.
        Dim IsPinChange, IsTPinChange, IsTPin2Change As Boolean
        Dim IsMobPinChange As Boolean
        Dim IsMobTPinChange As Boolean
        Dim IsMobTPin2Change As Boolean

        Dim bReturn As Boolean
        Try
            objData = New dIBUserMaster


            ' Insert always reloads rsMain with GetRecord(""), and so does an rsMain left as
            ' Nothing by an earlier call. Or evaluates both sides, which is harmless here.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' If this lookup returns a row, GetRecord also runs FillProperties and overwrites
                ' the properties the caller set. FillRs writes only Rows(0), so it fills the row
                ' added below only when this result is empty.
                GetRecord("")
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' NewRow takes the columns of the table GetRecord has just loaded, so every column
                ' name FillRs uses must exist in that result.
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            ' Change detection runs only in Update mode and only when Pin or TPin is non-blank. If
            ' both are blank, all six flags stay False and no history is written, even when TPin2
            ' or a mobile pin changed. And does not short-circuit, so Pin and TPin are tested in
            ' Insert mode too.
            If (UpdateMode = EnumClass.DataUpdateEnum.Update And (Pin <> "" Or TPin <> "")) Then
                Dim objoldFunctions As New Solroza.General.clsFunctions

                ' The old side is the stored, already encrypted column value, taken before FillRs
                ' overwrites row 0; a null column becomes "". The new side is the current property
                ' encrypted the same way, so each comparison below is between two encrypted
                ' strings.
                strOldPin = IIf(IsDBNull(rsMain.Rows(0).Item("Pin")), "", rsMain.Rows(0).Item("Pin"))
                strNewPin = objoldFunctions.Encrypt3Des(Pin, Solroza.General.clsFunctions.eSoftware.General)

                strOldTrnPin = IIf(IsDBNull(rsMain.Rows(0).Item("TPin")), "", rsMain.Rows(0).Item("TPin"))
                strNewTrnPin = objoldFunctions.Encrypt3Des(TPin, Solroza.General.clsFunctions.eSoftware.General)

                strOldTrnPin2 = IIf(IsDBNull(rsMain.Rows(0).Item("TPin2")), "", rsMain.Rows(0).Item("TPin2"))
                strNewTrnPin2 = objoldFunctions.Encrypt3Des(TPin2, Solroza.General.clsFunctions.eSoftware.General)

                strOldMobPin = IIf(IsDBNull(rsMain.Rows(0).Item("MobPin")), "", rsMain.Rows(0).Item("MobPin"))
                strNewMobPin = objoldFunctions.Encrypt3Des(MobPin, Solroza.General.clsFunctions.eSoftware.General)

                strOldMobTrnPin1 = IIf(IsDBNull(rsMain.Rows(0).Item("MobTPin")), "", rsMain.Rows(0).Item("MobTPin"))
                strNewMobTrnPin1 = objoldFunctions.Encrypt3Des(MobTPin, Solroza.General.clsFunctions.eSoftware.General)

                strOldMobTrnPin2 = IIf(IsDBNull(rsMain.Rows(0).Item("MobTPin2")), "", rsMain.Rows(0).Item("MobTPin2"))
                strNewMobTrnPin2 = objoldFunctions.Encrypt3Des(MobTPin2, Solroza.General.clsFunctions.eSoftware.General)
                objoldFunctions = Nothing

                ' Each flag compares one old/new pair. The six checks are independent, so a single
                ' save can be followed by several history entries.
                If strOldPin <> strNewPin Then
                    IsPinChange = True
                End If

                If strOldTrnPin <> strNewTrnPin Then
                    IsTPinChange = True
                End If
                If strOldTrnPin2 <> strNewTrnPin2 Then
                    IsTPin2Change = True
                End If

                If strOldMobPin <> strNewMobPin Then
                    IsMobPinChange = True
                End If

                If strOldMobTrnPin1 <> strNewMobTrnPin1 Then
                    IsMobTPinChange = True
                End If
                If strOldMobTrnPin2 <> strNewMobTrnPin2 Then
                    IsMobTPin2Change = True
                End If
            End If

            ' FillRs must come after the snapshot above, because it replaces the stored encrypted
            ' pins in row 0 with the current values.
            FillRs()
            ' The data layer receives the whole table. Its Boolean result becomes the return value
            ' and also decides whether any history is written.
            bReturn = objData.InsertUpdateRecord(rsMain)

            ' Each history call passes an enum value identifying the entry, 0 as the customer id,
            ' UserId, and the old and new encrypted strings. It also passes that pin's generated
            ' date-time and operator properties, plus the WorkingDate, TerminalID and ClientIP
            ' values set through the write-only properties.
            If bReturn = True Then
                If IsPinChange = True Then
                    objData.AddInIBPinGenerateHistory(EnumClass.enumUserTypes.IBBank, 0, UserId, strOldPin, strNewPin, PinGeneratedDateTime, mvarWorkingDate, PinGeneratedOpr, mvarTerminalID, mvarClientIP)
                End If
                If IsTPinChange = True Then
                    objData.AddInIBPinGenerateHistory(EnumClass.enumPinTypes.TrnPin, 0, UserId, strOldTrnPin, strNewTrnPin, TPinGeneratedDateTime, mvarWorkingDate, TPinGeneratedOpr, mvarTerminalID, mvarClientIP)
                End If
                If IsTPin2Change = True Then
                    objData.AddInIBPinGenerateHistory(EnumClass.enumPinTypes.TrnPin2, 0, UserId, strOldTrnPin2, strNewTrnPin2, TPin2GeneratedDateTime, mvarWorkingDate, TPin2GeneratedOpr, mvarTerminalID, mvarClientIP)
                End If
                ' The mobile entries use MobBankPin, MobTrnPin1 and MobTrnPin2 from enumPinTypes,
                ' each with the matching Mob generated date-time and operator.
                If IsMobPinChange = True Then
                    objData.AddInIBPinGenerateHistory(EnumClass.enumPinTypes.MobBankPin, 0, UserId, strOldMobPin, strNewMobPin, MobPinGeneratedDateTime, mvarWorkingDate, MobPinGeneratedOpr, mvarTerminalID, mvarClientIP)
                End If
                If IsMobTPinChange = True Then
                    objData.AddInIBPinGenerateHistory(EnumClass.enumPinTypes.MobTrnPin1, 0, UserId, strOldMobTrnPin1, strNewMobTrnPin1, MobTPinGeneratedDateTime, mvarWorkingDate, MobTPinGeneratedOpr, mvarTerminalID, mvarClientIP)
                End If

                If IsMobTPin2Change = True Then
                    objData.AddInIBPinGenerateHistory(EnumClass.enumPinTypes.MobTrnPin2, 0, UserId, strOldMobTrnPin2, strNewMobTrnPin2, MobTPin2GeneratedDateTime, mvarWorkingDate, MobTPin2GeneratedOpr, mvarTerminalID, mvarClientIP)
                End If
            End If
            objData = Nothing
            ' If a history call throws, the master row has already been saved; the exception is
            ' then wrapped and rethrown, and this line is not reached.
            InsertUpdateRecord = bReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch, the customer id range and the generation mode to the data layer and
    ''' returns its table unchanged. Each call uses a fresh dIBUserMaster that is released in
    ''' Finally.
    ''' </summary>
    Public Function GetRsForPinGenerate(ByVal pBranch As String, ByVal pFromCustId As Int32, ByVal pToCustId As Int32, ByVal pGenMode As Short) As DataTable
        Const Procname As String = "GetRsForPinGenerate"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            GetRsForPinGenerate = objData.GetRsForPinGenerate(pBranch, pFromCustId, pToCustId, pGenMode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the given branch, account type, account number and mode,
    ''' with no processing here.
    ''' </summary>
    Public Function GetRsSessionReject(ByVal pBranch As String, ByVal pAcType As String, ByVal pAcno As String, ByVal pGenMode As Integer) As DataTable
        Const Procname As String = "GetRsSessionReject"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            GetRsSessionReject = objData.GetRsSessionReject(pBranch, pAcType, pAcno, pGenMode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' pForMobileWeb and pIncludeTrnPin are forwarded as given, together with the user id list.
    ''' Whatever selection they drive happens in the data layer.
    ''' </summary>
    Public Function GetRsForPinPrinting(ByVal pBranch As String, ByVal pFromCustId As Int32, ByVal pToCustId As Int32, ByVal pUserIds As String, ByVal pForMobileWeb As Boolean, ByVal pIncludeTrnPin As Boolean) As DataTable
        Const Procname As String = "GetRsForPinPrinting"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            GetRsForPinPrinting = objData.GetRsForPinPrinting(pBranch, pFromCustId, pToCustId, pUserIds, pForMobileWeb, pIncludeTrnPin)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The argument order differs from GetRsForPinGenerate: pGenFor and pGenMode come before the
    ''' customer id range, and they are forwarded in that same order.
    ''' </summary>
    Public Function GetRsForTrnPinGenerate(ByVal pBranch As String, ByVal pGenFor As Integer, ByVal pGenMode As Integer, ByVal pFromCustId As Int32, ByVal pToCustId As Int32) As DataTable
        Const Procname As String = "GetRsForTrnPinGenerate"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            GetRsForTrnPinGenerate = objData.GetRsForTrnPinGenerate(pBranch, pGenFor, pGenMode, pFromCustId, pToCustId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetRsForPinPrinting, without the pIncludeTrnPin argument.
    ''' </summary>
    Public Function GetRsForTrnPinPrinting(ByVal pBranch As String, ByVal pFromCustId As Int32, ByVal pToCustId As Int32, ByVal pUserIds As String, ByVal pForMobileWeb As Boolean) As DataTable
        Const Procname As String = "GetRsForTrnPinPrinting"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            GetRsForTrnPinPrinting = objData.GetRsForTrnPinPrinting(pBranch, pFromCustId, pToCustId, pUserIds, pForMobileWeb)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Optional parameters set to Nothing take their type defaults. A caller that omits them passes
    ''' 0 for pCustId and pUserID and the default Date, 1 January of year 1, for pWorkingDate. The
    ''' query text is forwarded unchanged.
    ''' </summary>
    Public Function UpdateByExecuteCmd(ByVal strQuery As String, Optional ByVal pCustId As Integer = Nothing, Optional ByVal pUserID As Integer = Nothing, Optional ByVal pWorkingDate As Date = Nothing) As Boolean
        Const Procname As String = "UpdateByExecuteCmd"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            UpdateByExecuteCmd = objData.UpdateByExecuteCmd(strQuery, pCustId, pUserID, pWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' iPrefUserID is taken ByRef and handed straight on, so if the data layer's parameter is ByRef
    ''' too, a value it assigns there reaches the caller.
    ''' </summary>
    Public Function GetNextMemberID(ByRef iPrefUserID As String) As Integer
        Const Procname As String = "GetNextMemberID"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            GetNextMemberID = objData.GetNextMemberID(iPrefUserID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' poutPrefUserID and poutUserID are ByRef and are forwarded by reference. When the data
    ''' layer's matching parameters are also ByRef, the values it assigns reach the caller along
    ''' with the Boolean.
    ''' </summary>
    Public Function CheckCustIDExists(ByVal pCustomerNo As Integer, ByRef poutPrefUserID As String, ByRef poutUserID As String) As Boolean
        Const Procname As String = "CheckCustIDExists"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            CheckCustIDExists = objData.CheckCustIDExists(pCustomerNo, poutPrefUserID, poutUserID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Forwards all thirteen values in declaration order. Omitted optional arguments default to an
    ''' empty mobile number, provider 0, SMS password flag 0, enumEBankAvailability.Allowed,
    ''' YesNoEnum.Yes for the thumb, security question and image captcha flags, and address type 0.
    ''' </summary>
    Public Function UpdateCustIBPrefID(ByVal pCustomerNo As Integer, ByVal pIBPrefUserID As String,
                                       ByVal pCustEMail As String, ByVal pTransEMail As String,
                                       ByVal pEmailPwdRequired As Short,
                                       Optional ByVal pMobNo As String = "",
                                       Optional ByVal pProviderId As Short = 0,
                                       Optional ByVal pSMSPwdRequired As Short = 0,
                                       Optional ByVal pEBankAllowed As Short = EnumClass.enumEBankAvailability.Allowed,
                                       Optional ByVal pThumbImpressionReq As Short = EnumClass.YesNoEnum.Yes,
                                       Optional ByVal pSecurityQuestionReq As Short = EnumClass.YesNoEnum.Yes,
                                       Optional ByVal pImageCaptchaReq As Short = EnumClass.YesNoEnum.Yes,
                                       Optional ByVal pAllowAddressType As Short = 0) As Boolean

        Const Procname As String = "UpdateCustIBPrefID"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            UpdateCustIBPrefID = objData.UpdateCustIBPrefID(pCustomerNo, pIBPrefUserID, pCustEMail, pTransEMail, pEmailPwdRequired, pMobNo, pProviderId, pSMSPwdRequired, pEBankAllowed, pThumbImpressionReq, pSecurityQuestionReq, pImageCaptchaReq, pAllowAddressType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Draws four bytes from RNGCryptoServiceProvider, reads them as an unsigned 32-bit number and
    ''' reduces it modulo 100000001, giving 0 to 100000000, which fits in Integer for CInt. That
    ''' number is passed to Encrypt3Des, and the first eight characters of the output are returned.
    ''' The result is therefore a prefix of the encrypted text, not the number's digits. Example:
    ''' bytes FF FF FF FF give 4294967295; 42 times 100000001 is 4200000042, which leaves 94967253.
    ''' </summary>
    Public Function GeneratePin() As String
        Const Procname As String = "GeneratePin"
        Dim objoldFunctions As Solroza.General.clsFunctions
        Try
            Dim lPinNum As Integer
            ' bytRandom(3) declares indexes 0 to 3, that is four bytes, which is exactly what
            ' ToUInt32 reads from offset 0.
            Dim bytRandom(3) As Byte
            objoldFunctions = New Solroza.General.clsFunctions
            Using objRng As New System.Security.Cryptography.RNGCryptoServiceProvider
                objRng.GetBytes(bytRandom)
            End Using
            lPinNum = CInt(BitConverter.ToUInt32(bytRandom, 0) Mod 100000001UI)
            ' Left returns the whole string when it has fewer than eight characters, so the length
            ' of the result depends on Encrypt3Des's output.
            GeneratePin = Left(objoldFunctions.Encrypt3Des(lPinNum, Solroza.General.clsFunctions.eSoftware.General), 8)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objoldFunctions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards one print-history entry unchanged. Unlike the history calls in InsertUpdateRecord,
    ''' the customer id, node and client IP come from the caller rather than from instance fields.
    ''' </summary>
    Public Function AddInIBPinPrintHistory(ByVal pPinType As String, ByVal pCustId As Int32, ByVal pUserID As String, ByVal pPrintDateTime As Date, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal pNode As Integer, ByVal pClientIP As String) As Boolean
        Const Procname As String = "AddInIBPinPrintHistory"
        Dim objData As dIBUserMaster
        Try
            objData = New dIBUserMaster
            AddInIBPinPrintHistory = objData.AddInIBPinPrintHistory(pPinType, pCustId, pUserID, pPrintDateTime, pWorkingDate, pOpr, pNode, pClientIP)
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function


End Class
