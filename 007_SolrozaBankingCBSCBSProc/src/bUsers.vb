' Holds one user record of the banking system in memory and moves it between callers and the
' CBSData.dUsers data layer. GetRecord or GetRecordbyAlphacode loads a row into rsMain, fills the
' fields, takes a snapshot of the alpha code and teller GL number, and derives ValidForTrn.
' InsertUpdateRecord writes the fields back through the same rsMain table and, on insert, writes a
' change-history entry. DoLogin checks a loaded user against branch, authorisation, status,
' password, concurrent-login and password-expiry rules, then records the session on the terminal,
' in login history and through UpdateLoginDetails. DoLogOut removes the terminal binding and
' closes the history entry, so a record must be loaded before either call.
Imports Solroza.General

Partial Public Class bUsers
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Public field behind LogInBranch, so callers can set either one. It is the branch a session
    ''' is opened from: DoLogin reads that branch's record for the working date and, for most banks,
    ''' requires it to equal BranchCode, and InsertUpdateRecord fetches the working date for it.
    ''' </summary>
    Public mvarLogInBranch As Integer

    Private mvarCode As Integer
    Private mvarAlphaCode As String
    Private mvarBranchCode As Integer
    Private mvarPassword As String
    Private mvarName As String
    Private mvarDesignation As String
    Private mvarIdentityNumber As String
    ''' <summary>
    ''' Current session times are held as Object so they can take DBNull: an insert clears both to
    ''' DBNull.Value, DoLogin sets LogIn to Now and LogOut to DBNull, and DoLogOut sets LogOut to
    ''' Now.
    ''' </summary>
    Private mvarLogIn, mvarLogOut As Object
    Private mvarCreationDate, mvarModificationDate As Object
    Private mvarCreatedBy As String
    Private mvarAuthorisedBy As String
    ''' <summary>
    ''' Days a password stays valid. On insert DueDate is CreationDate plus this many days, so a
    ''' value of 30 gives a due date 30 days after creation.
    ''' </summary>
    Private mvarChangeFrequency As Short
    Private mvarLogOutTime As Short
    ''' <summary>
    ''' Status code. GetRecord treats 9 as not valid for transactions, and DoLogin refuses
    ''' UserIndicator.Discarded.
    ''' </summary>
    Private mvarIndicator As Short
    ''' <summary>
    ''' Password due date, held as Object and converted with CDate in DoLogin; a value CDate cannot
    ''' convert raises an exception there.
    ''' </summary>
    Private mvarDueDate As Object
    Private mvarMultipleLogin As Short
    Private mvarPassingLevel As Short
    Private mvarNode As Short
    ''' <summary>
    ''' DoLogin tests this as a Boolean, so any nonzero value blocks login, while GetRecord clears
    ''' ValidForTrn only when it is exactly 1.
    ''' </summary>
    Private mvarDisabled As Short
    Private mvarLoggedIn As Short
    ''' <summary>
    ''' Session values from before the latest successful DoLogin. They are copied from LogIn, LogOut
    ''' and Node just before those are overwritten, with DBNull mapped to an empty string or 0, and
    ''' are reset to empty at the start of every DoLogin call.
    ''' </summary>
    Private mvarLastLogOut, mvarLastLogin As Object
    Private mvarLastLoggedNode As Short
    ''' <summary>
    ''' While True, InsertUpdateRecord skips RecordChanges on update. DoLogOut raises it around its
    ''' own save and lowers it afterwards.
    ''' </summary>
    Private blnEditWhileLogOut As Boolean
    Private mvarAuthorised As Short
    Private mvarBranchName As String
    ''' <summary>
    ''' Derived on load: set True when a row is found, then cleared if Authorised is 0, Indicator is
    ''' 9 or Disabled is 1.
    ''' </summary>
    Private mvarblnValidForTrn As Boolean
    Private mvarCorrectionOpr As Integer
    Private mvarTellerGLAcno As Double
    Private mvarCashierType As Short
    Private mVarMobileNo As String
    Private mVarEmaiId As String
    Private mVarEmployeeID As String
    Private mvarTrnUntalledAlert As Byte
    Public lBatchID As Integer
    Public ErrorStr As String
    ''' <summary>
    ''' If either blnPass or blnReject is True, InsertUpdateRecord skips RecordChanges; the
    ''' constructor starts both at False.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    ''' <summary>
    ''' Carries a non-blocking password-expiry warning from DoLogin. A login that gets one still
    ''' succeeds.
    ''' </summary>
    Public WarningMsg As String
    Private blnRecordChanged As Boolean
    ''' <summary>
    ''' Snapshot of the alpha code and teller GL account number taken at load, so the loaded values
    ''' stay available after the properties are edited.
    ''' </summary>
    Private strOLDAlphaCode As String
    Private dblOLDTellerGLAcno As Double
    Private TellerGLAcName As String
    Private TellerGLAcCurrency As String
    Public mvarBioLogin As Byte

    Private disposed As Boolean = False

    ''' <summary>
    ''' Table shared by the load and save methods. Loads replace it with the data layer's result,
    ''' and InsertUpdateRecord appends a row to it on insert and passes it to
    ''' dUsers.InsertUpdateRecord.
    ''' </summary>
    Dim rsMain As New DataTable
    Dim gFunc As New clsFunctions

    ''' <summary>
    ''' Created in the constructor. DoLogin uses BranchMaster for the working date and branch state,
    ''' and Terminals to bind the user to the node they log in from.
    ''' </summary>
    Public BranchMaster As bBranchMaster
    Public Terminals As bTerminals

    Private mvarCurrencyCode As String
    Private mvarUserDeptCode As Integer
    Private strOLDPassword As String
    Private mvarUserTransfer As Integer
    Private mvarAppServerName As String
    Private mvarPdfInstall As Integer

    Private mvarUserType As Enums.EnumClass.FIUserType
    Private mvarWebAllow As Short
    Private mvarSMSAllow As Short
    Private mvarSMSPin As String
    Private mvarDailyAgentCode As Integer
    Private mvarPrinterName As String
    Private mvarAcInputAllow As Short
    ''' <summary>
    ''' The three balance-view settings are Byte fields behind Short properties, so assigning a
    ''' value outside 0 to 255 raises an OverflowException in the setter.
    ''' </summary>
    Private mvarBalViewOnEntry As Byte
    Private mvarBalViewOnAutho As Byte
    Private mvarBalViewOnEnq As Byte
    Private mvarReportRights As Byte
    Private mvarHODCode As Integer

    Private mvarInActiveDate As Object
    Private mvarBankingMethod As Short
    Private mvarStmtViewAlert As Short
    Private mvarStopCrossCurrencyCashTrn As Short
    Private mvarPreventDiscreationEntry As Short
    Private mvarLoanCollectType As Short
    Private mvarProcesstimeCode As Short
    Private mvarIsCustRelationManager As Byte
    Private mvarAlertOnLogin As Short
    Private mvarHRMSDesignation As Short
    Private mvarHRMSDepartment As Short
    ''' <summary>
    ''' Defaults to 1. DoLogin runs the second concurrent-login rule, the terminal binding, the
    ''' login-history insert and UpdateLoginDetails only when it is 1, so with any other value a
    ''' login that passes the checks returns success without recording the session.
    ''' </summary>
    Private mvarLoginSoftwareId As Integer = 1
    Public CorrectedAuthoNode As Integer
    Public WriteOnly Property LoginSoftwareId As Integer
        Set(value As Integer)
            mvarLoginSoftwareId = value
        End Set
    End Property

    Public Property code() As Integer
        Get
            code = mvarCode
        End Get
        Set(ByVal Value As Integer)

            mvarCode = Value

        End Set
    End Property

    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)

            mvarAlphaCode = Value

        End Set
    End Property
    Public Property IsCustRelationManager() As Byte
        Get
            IsCustRelationManager = mvarIsCustRelationManager
        End Get
        Set(ByVal Value As Byte)
            mvarIsCustRelationManager = Value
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

    ''' <summary>
    ''' Write-only. The value is stored only after passing through gFunc.Encrypt3Des, the same call
    ''' DoLogin uses on the attempt when the password type setting selects cbs_vb.
    ''' </summary>
    Public WriteOnly Property Password() As String
        Set(ByVal Value As String)

            mvarPassword = gFunc.Encrypt3Des(Value, clsFunctions.eSoftware.swCBS)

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

    Public Property Designation() As String
        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal Value As String)

            mvarDesignation = Value

        End Set
    End Property

    Public Property IdentityNumber() As String
        Get
            IdentityNumber = mvarIdentityNumber
        End Get
        Set(ByVal Value As String)

            mvarIdentityNumber = Value

        End Set
    End Property

    Public Property LogIn() As Object
        Get
            LogIn = mvarLogIn
        End Get
        Set(ByVal Value As Object)

            mvarLogIn = Value

        End Set
    End Property

    Public Property LogOut() As Object
        Get
            LogOut = mvarLogOut
        End Get
        Set(ByVal Value As Object)

            mvarLogOut = Value

        End Set
    End Property

    Public Property CreationDate() As Object
        Get
            CreationDate = mvarCreationDate
        End Get
        Set(ByVal Value As Object)

            mvarCreationDate = Value

        End Set
    End Property

    Public Property ModificationDate() As Object
        Get
            ModificationDate = mvarModificationDate
        End Get
        Set(ByVal Value As Object)

            mvarModificationDate = Value

        End Set
    End Property

    Public Property CreatedBy() As String
        Get
            CreatedBy = mvarCreatedBy
        End Get
        Set(ByVal Value As String)

            mvarCreatedBy = Value

        End Set
    End Property

    Public Property AuthorisedBy() As String
        Get
            AuthorisedBy = mvarAuthorisedBy
        End Get
        Set(ByVal Value As String)

            mvarAuthorisedBy = Value

        End Set
    End Property

    Public Property ChangeFrequency() As Short
        Get
            ChangeFrequency = mvarChangeFrequency
        End Get
        Set(ByVal Value As Short)

            mvarChangeFrequency = Value

        End Set
    End Property

    Public Property LogOutTime() As Short
        Get
            LogOutTime = mvarLogOutTime
        End Get
        Set(ByVal Value As Short)


            mvarLogOutTime = Value

        End Set
    End Property

    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As Short)

            mvarIndicator = Value

        End Set
    End Property

    Public Property DueDate() As Object
        Get
            DueDate = mvarDueDate
        End Get
        Set(ByVal Value As Object)

            mvarDueDate = Value

        End Set
    End Property

    ''' <summary>
    ''' Zero makes DoLogin apply the concurrent-login rules to a normal user; any other value skips
    ''' them.
    ''' </summary>
    Public Property MultipleLogin() As Short
        Get
            MultipleLogin = mvarMultipleLogin
        End Get
        Set(ByVal Value As Short)

            mvarMultipleLogin = Value

        End Set
    End Property

    Public Property PassingLevel() As Short
        Get
            PassingLevel = mvarPassingLevel
        End Get
        Set(ByVal Value As Short)

            mvarPassingLevel = Value

        End Set
    End Property

    ''' <summary>
    ''' Node the user last logged in from. DoLogin compares it with the current node, then replaces
    ''' it on success.
    ''' </summary>
    Public Property Node() As Short
        Get
            Node = mvarNode
        End Get
        Set(ByVal Value As Short)

            mvarNode = Value

        End Set
    End Property

    Public Property Disabled() As Short
        Get
            Disabled = mvarDisabled
        End Get
        Set(ByVal Value As Short)

            mvarDisabled = Value

        End Set
    End Property

    ''' <summary>
    ''' DoLogin's concurrent-login rules act only when this is 1. A successful login sets it to 1,
    ''' and DoLogOut sets it to 0.
    ''' </summary>
    Public Property LoggedIn() As Short
        Get
            LoggedIn = mvarLoggedIn
        End Get
        Set(ByVal Value As Short)

            mvarLoggedIn = Value

        End Set
    End Property

    Public Property CorrectionOpr() As Integer
        Get
            CorrectionOpr = mvarCorrectionOpr
        End Get
        Set(ByVal Value As Integer)

            mvarCorrectionOpr = Value

        End Set
    End Property

    Public Property BioLogin() As Byte
        Get
            BioLogin = mvarBioLogin
        End Get
        Set(ByVal Value As Byte)

            mvarBioLogin = Value

        End Set
    End Property

    Public Property LogInBranch() As Integer
        Get
            LogInBranch = mvarLogInBranch
        End Get
        Set(ByVal Value As Integer)


            mvarLogInBranch = Value

        End Set
    End Property

    ''' <summary>
    ''' Read-only; filled only by DoLogin, from the values it is about to overwrite.
    ''' </summary>
    Public ReadOnly Property LastLogOut() As Object
        Get
            LastLogOut = mvarLastLogOut
        End Get
    End Property

    Public ReadOnly Property LastLogin() As Object
        Get
            LastLogin = mvarLastLogin
        End Get
    End Property

    Public ReadOnly Property LastLoggedNode() As Short
        Get
            LastLoggedNode = mvarLastLoggedNode
        End Get
    End Property

    Public Property EditWhileLogOut() As Boolean
        Get
            EditWhileLogOut = blnEditWhileLogOut
        End Get
        Set(ByVal Value As Boolean)

            blnEditWhileLogOut = Value

        End Set
    End Property

    ''' <summary>
    ''' DoLogin admits only the value 1; GetRecord clears ValidForTrn for 0.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)

            mvarAuthorised = Value

        End Set
    End Property

    ''' <summary>
    ''' Read-only; set on load through GetBranchName for the user's BranchCode.
    ''' </summary>
    Public ReadOnly Property BranchName() As String
        Get
            BranchName = mvarBranchName
        End Get
    End Property

    Public Property ValidForTrn() As Boolean
        Get
            ValidForTrn = mvarblnValidForTrn
        End Get
        Set(ByVal Value As Boolean)


            mvarblnValidForTrn = Value

        End Set
    End Property

    Private Property TellerGLAcno() As Double
        Get
            TellerGLAcno = mvarTellerGLAcno
        End Get
        Set(ByVal Value As Double)


            mvarTellerGLAcno = Value

        End Set
    End Property

    Public Property CashierType() As Short
        Get
            CashierType = mvarCashierType
        End Get
        Set(ByVal Value As Short)


            mvarCashierType = Value

        End Set
    End Property

    Private Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)

            mvarCurrencyCode = Value

        End Set
    End Property

    Public Property UserDeptCode() As Integer
        Get
            UserDeptCode = mvarUserDeptCode
        End Get
        Set(ByVal value As Integer)
            mvarUserDeptCode = value
        End Set
    End Property

    Public Property UserTransfer() As Integer
        Get
            UserTransfer = mvarUserTransfer
        End Get
        Set(ByVal value As Integer)
            mvarUserTransfer = value
        End Set
    End Property

    Public Property AppServerName() As String
        Get
            AppServerName = mvarAppServerName
        End Get

        Set(ByVal Value As String)
            mvarAppServerName = Value
        End Set
    End Property

    Public Property MobileNumber() As String
        Get
            MobileNumber = mVarMobileNo
        End Get

        Set(ByVal Value As String)
            mVarMobileNo = Value
        End Set
    End Property

    Public Property EmailId() As String
        Get
            EmailId = mVarEmaiId
        End Get

        Set(ByVal Value As String)
            mVarEmaiId = Value
        End Set
    End Property
    Public Property EmployeeID() As String
        Get
            EmployeeID = mVarEmployeeID
        End Get
        Set(ByVal value As String)
            mVarEmployeeID = value
        End Set
    End Property
    Public Property PdfInstall() As Integer
        Get
            PdfInstall = mvarPdfInstall
        End Get

        Set(ByVal Value As Integer)
            mvarPdfInstall = Value
        End Set
    End Property


    ''' <summary>
    ''' Only iNormalUser users are bound to terminals at login and unbound at logout, and only they
    ''' are subject to the concurrent-login rules.
    ''' </summary>
    Public Property UserType() As Enums.EnumClass.FIUserType
        Get
            UserType = mvarUserType
        End Get

        Set(ByVal Value As Enums.EnumClass.FIUserType)
            mvarUserType = Value
        End Set
    End Property

    Public Property WebAllow() As Short
        Get
            WebAllow = mvarWebAllow
        End Get

        Set(ByVal Value As Short)
            mvarWebAllow = Value
        End Set
    End Property

    Public Property SMSAllow() As Short
        Get
            SMSAllow = mvarSMSAllow
        End Get

        Set(ByVal Value As Short)
            mvarSMSAllow = Value
        End Set
    End Property
    Public Property SMSPin() As String
        Get
            SMSPin = mvarSMSPin
        End Get

        Set(ByVal Value As String)
            mvarSMSPin = Value
        End Set
    End Property

    Public Property DailyAgentCode() As Integer
        Get
            DailyAgentCode = mvarDailyAgentCode
        End Get

        Set(ByVal Value As Integer)
            mvarDailyAgentCode = Value
        End Set
    End Property

    Public Property PrinterName() As String
        Get
            PrinterName = mvarPrinterName
        End Get

        Set(ByVal Value As String)
            mvarPrinterName = Value
        End Set
    End Property

    Public Property AcInputAllow() As Short
        Get
            AcInputAllow = mvarAcInputAllow
        End Get

        Set(ByVal Value As Short)
            mvarAcInputAllow = Value
        End Set
    End Property

    Public Property BalViewOnEntry() As Short
        Get
            BalViewOnEntry = mvarBalViewOnEntry
        End Get

        Set(ByVal Value As Short)
            mvarBalViewOnEntry = Value
        End Set
    End Property
    Public Property BalViewOnAutho() As Short
        Get
            BalViewOnAutho = mvarBalViewOnAutho
        End Get

        Set(ByVal Value As Short)
            mvarBalViewOnAutho = Value
        End Set
    End Property
    Public Property BalViewOnEnq() As Short
        Get
            BalViewOnEnq = mvarBalViewOnEnq
        End Get

        Set(ByVal Value As Short)
            mvarBalViewOnEnq = Value
        End Set
    End Property

    Public Property ReportRights() As Byte
        Get
            ReportRights = mvarReportRights
        End Get

        Set(ByVal Value As Byte)
            mvarReportRights = Value
        End Set
    End Property
    Public Property HODCode() As Integer
        Get
            HODCode = mvarHODCode
        End Get

        Set(ByVal Value As Integer)
            mvarHODCode = Value
        End Set
    End Property
    Public Property InActiveDate() As Object
        Get
            InActiveDate = mvarInActiveDate
        End Get
        Set(ByVal Value As Object)

            mvarInActiveDate = Value

        End Set
    End Property

    Public Property BankingMethod() As Short
        Get
            BankingMethod = mvarBankingMethod
        End Get
        Set(ByVal Value As Short)
            mvarBankingMethod = Value
        End Set
    End Property

    Public Property StmtViewAlert() As Short
        Get
            StmtViewAlert = mvarStmtViewAlert
        End Get
        Set(ByVal Value As Short)
            mvarStmtViewAlert = Value
        End Set
    End Property
    Public Property TrnUntalledAlert() As Byte
        Get
            TrnUntalledAlert = mvarTrnUntalledAlert
        End Get
        Set(ByVal Value As Byte)
            mvarTrnUntalledAlert = Value
        End Set
    End Property
    Public Property StopCrossCurrencyCashTrn() As Short
        Get
            StopCrossCurrencyCashTrn = mvarStopCrossCurrencyCashTrn
        End Get
        Set(ByVal Value As Short)
            mvarStopCrossCurrencyCashTrn = Value
        End Set
    End Property
    Public Property PreventDiscreationEntry() As Short
        Get
            PreventDiscreationEntry = mvarPreventDiscreationEntry
        End Get
        Set(ByVal Value As Short)
            mvarPreventDiscreationEntry = Value
        End Set
    End Property

    Public Property LoanCollectType() As Short
        Get
            LoanCollectType = mvarLoanCollectType
        End Get
        Set(ByVal Value As Short)
            mvarLoanCollectType = Value
        End Set
    End Property
    Public Property ProcesstimeCode() As Short
        Get
            ProcesstimeCode = mvarProcesstimeCode
        End Get
        Set(ByVal Value As Short)
            mvarProcesstimeCode = Value
        End Set
    End Property

    Public Property AlertOnLogin() As Short
        Get
            AlertOnLogin = mvarAlertOnLogin
        End Get
        Set(ByVal Value As Short)
            mvarAlertOnLogin = Value
        End Set
    End Property
    Public Property HRMSDesignation() As Short
        Get
            HRMSDesignation = mvarHRMSDesignation
        End Get
        Set(ByVal Value As Short)
            mvarHRMSDesignation = Value
        End Set
    End Property
    Public Property HRMSDepartment() As Short
        Get
            HRMSDepartment = mvarHRMSDepartment
        End Get
        Set(ByVal Value As Short)
            mvarHRMSDepartment = Value
        End Set
    End Property


    ''' <summary>
    ''' Sets up the helper and the branch and terminal objects that DoLogin depends on. No user is
    ''' loaded until GetRecord or GetRecordbyAlphacode is called.
    ''' </summary>
    Public Sub New()

        gFunc = New clsFunctions

        blnPass = False
        blnReject = False
        BranchMaster = New bBranchMaster
        Terminals = New bTerminals
    End Sub

    ''' <summary>
    ''' Loads a user by numeric id and returns True only when a row is found. With no row it returns
    ''' False, leaves the fields unchanged and leaves rsMain holding the empty result. An authorised
    ''' user with Disabled 1 still loads and returns True, but ValidForTrn ends up False.
    ''' </summary>
    Public Function GetRecord(ByRef UserId As Integer) As Boolean
        Dim rsData As New CBSData.dUsers
        Try

            rsMain = rsData.GetRecord(UserId, Nothing)
            If rsMain.Rows.Count > 0 Then
                mvarblnValidForTrn = True
                ' Order matters here: the snapshot and the branch lookup come after
                ' FillProperties, and the validity checks below can override the True set above.
                FillProperties()
                strOLDAlphaCode = AlphaCode
                dblOLDTellerGLAcno = mvarTellerGLAcno
                mvarBranchName = GetBranchName(BranchCode)
                GetRecord = True
                ' Each check can only clear the flag, so their order does not change the outcome.
                If mvarAuthorised = 0 Then mvarblnValidForTrn = False
                If mvarIndicator = 9 Then mvarblnValidForTrn = False
                If mvarDisabled = 1 Then mvarblnValidForTrn = False
            End If
        Catch ex As Exception
            ' Any failure is rethrown, wrapped by LANVOVEXError with the method name and module
            ' name.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same load as GetRecord but keyed by alpha code. The post-load steps and validity rules are
    ''' identical, so a change to one should be mirrored in the other.
    ''' </summary>
    Public Function GetRecordbyAlphacode(ByRef strAlphacode As String) As Boolean
        Dim rsData As New CBSData.dUsers
        Try

            rsMain = rsData.GetRecordbyAlphacode(strAlphacode)
            If rsMain.Rows.Count > 0 Then
                mvarblnValidForTrn = True
                FillProperties()
                strOLDAlphaCode = AlphaCode
                dblOLDTellerGLAcno = mvarTellerGLAcno
                mvarBranchName = GetBranchName(BranchCode)
                GetRecordbyAlphacode = True
                If mvarAuthorised = 0 Then mvarblnValidForTrn = False
                If mvarIndicator = 9 Then mvarblnValidForTrn = False
                If mvarDisabled = 1 Then mvarblnValidForTrn = False

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordbyAlphacode", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Saves the current fields. It returns False and saves nothing, with Msg0221 in ErrorStr, when
    ''' no working date is found for LogInBranch. On insert it prepares a new row and its stamps; on
    ''' update it may record changes first. It returns the data layer's result and reads the saved
    ''' Code back into this object.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsData As New CBSData.dUsers
        Try
            ErrorStr = ""
            ' Insert always starts from an empty table. An update reuses the rows from the last
            ' load, because the Code read-back below indexes the first row.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
            End If
            ErrorStr = ""
            Dim rsWork As Object
            ' The working date is fetched before any field is changed, so a missing date leaves
            ' the fields untouched.
            rsWork = FetchWorkingDate(LogInBranch)
            If IsDBNull(rsWork) Then
                InsertUpdateRecord = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0221")
                Exit Function
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain through GetRecord with id 0 before a blank row is appended to the
                ' table it returns.
                Me.GetRecord(0)
                ' The creation stamp is the branch working date joined to the current clock time,
                ' for example the working date followed by 14:05:09. The date part therefore
                ' follows the business day rather than the machine date.
                Me.CreationDate = rsWork & " " & Now.ToString("HH:mm:ss")
                Me.ModificationDate = DBNull.Value
                ' DueDate counts ChangeFrequency days from CreationDate; with ChangeFrequency 0
                ' the password is due on the creation day itself.
                Me.DueDate = DateAdd(DateInterval.Day, Me.ChangeFrequency, Me.CreationDate)
                Me.LogIn = DBNull.Value
                Me.LogOut = DBNull.Value
                Me.Authorised = 0
                ' Rows.Add() with no values appends an empty row. FillRs runs after it, before the
                ' table reaches the data layer.
                rsMain.Rows.Add()
            Else
                ' RecordChanges runs only for ordinary edits: not while DoLogOut's save is in
                ' progress, shown by EditWhileLogOut, and not when blnPass or blnReject is set.
                If Me.EditWhileLogOut = False And blnPass = False And blnReject = False Then
                    RecordChanges()
                End If
            End If

            FillRs()

            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
            ' Code is read from the first row after the save, so after an insert this object holds
            ' the code found in the table once saving is done.
            Me.code = rsMain.Rows(0).Item("Code")

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Branch 0 is replaced by 9999 after the save and before the history entry, so
                ' that entry is filed under 9999.
                If Me.BranchCode = 0 Then Me.BranchCode = 9999
                ' Written only on insert. The history text joins the code and alpha code, so code
                ' 42 with alpha code ABC gives New Code 42-ABC.
                ADDChangeHistory(Me.BranchCode, "Users", "Code", CStr(Me.code), "New Code " & CStr(Me.code) & "-" & Me.AlphaCode, Me.mvarCode, 0, Me.CreatedBy, 0, 0, Me.mvarNode, Me.mvarCode, 0, DBNull.Value, Nothing, 0)
            End If

            Exit Function

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        Finally

            rsData = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Validates the loaded user and, on success, opens a session. Checks run in a fixed order, and
    ''' the first failure returns its status with ErrorStr set: branch match, authorisation,
    ''' discarded indicator, disabled flag, password, concurrent login, then password expiry. Only
    ''' disabled and wrong-password refusals are written to login history, with Status 0.
    ''' </summary>
    Public Function DoLogin(ByRef strPassword As String, ByRef CurrentNodeID As Short) As Enums.EnumClass.LoginStatusEnum
        Dim rsData As New CBSData.dUsers
        Dim rsData1 As New DataTable
        Dim bLogInHist As New bLoginHistory
        Dim lAge As Integer
        Dim rtn As Boolean
        Dim lBankNature As Byte
        Dim objBankPara As bBankParameters
        Dim dtWorkDate As Date
        Dim CBSPasswordCheck As CBSPasswordTypeEnum
        ' Default result, so any path that exits without setting a status reports an invalid
        ' attempt.
        DoLogin = Enums.EnumClass.LoginStatusEnum.cInvalidLoggInAttempt
        mvarLastLoggedNode = 0
        mvarLastLogin = ""
        mvarLastLogOut = ""
        Try
            lBankNature = GetBankNature()
            DoLogin = Enums.EnumClass.LoginStatusEnum.cInvalidLoggInAttempt
            ErrorStr = ""
            ' Expiry is judged against a working date. It starts as today's date and is replaced
            ' by the branch's date when the branch record is found.
            dtWorkDate = Now.Date
            If BranchMaster.GetRecord(LogInBranch) Then
                dtWorkDate = BranchMaster.WorkingDate
                ' Maintenance mode or a system lock switches to the bank-wide working date when a
                ' bank-parameters record is found. If both conditions hold, the second lookup
                ' repeats the first.
                If BranchMaster.MaintainanceMode <> 0 Then
                    objBankPara = New bBankParameters
                    If objBankPara.GetRecord Then dtWorkDate = objBankPara.WorkingDate
                    objBankPara.Dispose()
                    objBankPara = Nothing
                End If
                If BranchMaster.SystemLock = 1 Then
                    objBankPara = New bBankParameters
                    If objBankPara.GetRecord Then dtWorkDate = objBankPara.WorkingDate
                    objBankPara.Dispose()
                    objBankPara = Nothing
                End If
            End If
            ' Users of branch 9999 and co-operative banks skip the branch check. Otherwise a user
            ' of branch 5 logging in at branch 7 gets cUserInDifferentBranch.
            If BranchCode <> 9999 And lBankNature <> Enums.EnumClass.BankEnum.CoOperativeBank Then
                If BranchCode <> LogInBranch Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0011")
                    DoLogin = Enums.EnumClass.LoginStatusEnum.cUserInDifferentBranch
                    Exit Function
                End If
            End If
            ' Only Authorised equal to exactly 1 passes; 0 or any other value is refused.
            If Authorised <> 1 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0247")
                DoLogin = Enums.EnumClass.LoginStatusEnum.cUnauthorised
                Exit Function
            End If
            If Me.Indicator = Enums.EnumClass.UserIndicator.Discarded Then
                DoLogin = Enums.EnumClass.LoginStatusEnum.cInvalidLoggInAttempt
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0013")
                Exit Function
            End If
            CBSPasswordCheck = GetCBSPasswordType()
            Dim CBSPassword As String = ""
            ' The attempt is trimmed and encrypted the way the configuration selects, so it can be
            ' compared with the stored encrypted password. cbs_net also passes the upper-cased
            ' alpha code into EncryptPassword.
            If CBSPasswordCheck = CBSPasswordTypeEnum.cbs_net Then
                CBSPassword = gFunc.EncryptPassword(Trim(strPassword), Me.AlphaCode.ToUpper(), clsFunctions.eSoftware.swCBS)
            ElseIf CBSPasswordCheck = CBSPasswordTypeEnum.cbs_vb Then
                Dim gFunc1 As New clsFunctions
                CBSPassword = gFunc1.Encrypt3Des(Trim(strPassword), clsFunctions.eSoftware.swCBS)
                gFunc1 = Nothing
            End If
            ' Disabled is tested before the password, so a disabled user is refused and logged
            ' whether or not the password was right.
            If Me.Disabled Then
                DoLogin = Enums.EnumClass.LoginStatusEnum.cUserDisabled
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0015")
                With bLogInHist
                    .EndTime = Now
                    .StartTime = Now
                    .Status = 0
                    .TerminalNo = CurrentNodeID
                    .UserId = Me.code
                    .AppServerName = Me.AppServerName
                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                End With
                Exit Function
            End If
            ' A mismatch is refused only when BioLogin is 0. With BioLogin set, a mismatch skips
            ' every later check and the default invalid-attempt status is returned.
            If CBSPassword <> Me.mvarPassword Then
                If Me.mvarBioLogin = 0 Then
                    DoLogin = Enums.EnumClass.LoginStatusEnum.cIncorrectPassword
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0014")
                    With bLogInHist
                        .EndTime = Now
                        .StartTime = Now
                        .Status = 0
                        .TerminalNo = CurrentNodeID
                        .UserId = Me.code
                        .AppServerName = Me.AppServerName
                        .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    End With
                    Exit Function
                End If
            Else
                ' The concurrent-login rules apply only to normal users with MultipleLogin 0 who
                ' are already marked logged in. This first rule refuses a login from a different
                ' node, for every bank nature but one.
                If Me.MultipleLogin = 0 And Me.LoggedIn = 1 And Me.Node <> CurrentNodeID And Me.UserType = Enums.EnumClass.FIUserType.iNormalUser And lBankNature <> Enums.EnumClass.BankEnum.ROK_RKI Then
                    DoLogin = Enums.EnumClass.LoginStatusEnum.cMultipleLoginNotAllowed
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0016")
                    Exit Function
                End If
                ' The second rule covers the bank nature excluded above plus one more. It refuses
                ' even a login from the same node, but only when LoginSoftwareId is 1.
                If Me.MultipleLogin = 0 And Me.LoggedIn = 1 And Me.UserType = Enums.EnumClass.FIUserType.iNormalUser And (lBankNature = Enums.EnumClass.BankEnum.ROK_RKI Or lBankNature = Enums.EnumClass.BankEnum.ZalvezaSahakariBank) And mvarLoginSoftwareId = 1 Then
                    DoLogin = Enums.EnumClass.LoginStatusEnum.cMultipleLoginNotAllowed
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0016")
                    Exit Function
                End If
                ' Users with BioLogin set skip the expiry check and its warnings.
                If Me.mvarBioLogin = 0 Then
                    ' A due date before the working date blocks the login; a due date equal to it
                    ' is still allowed.
                    If CDate(Me.DueDate) < dtWorkDate Then
                        DoLogin = Enums.EnumClass.LoginStatusEnum.cPasswdTimeOver
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0017")
                        Exit Function
                    End If
                    ' Days left until the password is due. A due date 2 days after the working
                    ' date gives 2 and the Msg0018 warning with 2 filled in; a due date on the
                    ' working date gives 0 and Msg0019; 3 or more days gives no warning.
                    lAge = DateDiff(DateInterval.Day, dtWorkDate, CDate(Me.DueDate))
                    If lAge > 0 And lAge < 3 Then
                        WarningMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0018"), lAge)
                    End If
                    If lAge = 0 Then
                        WarningMsg = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0019")
                    End If
                End If

                ' The login has succeeded from here; the recording steps below do not change the
                ' result unless they throw.
                Me.LoggedIn = 1 : DoLogin = Enums.EnumClass.LoginStatusEnum.cSuccess
                If CBSPassword <> "" Then
                    rsData = New CBSData.dUsers
                    ' The previous session values are captured before LogIn, LogOut and Node are
                    ' overwritten below; reordering these lines would lose them.
                    mvarLastLogin = IIf(IsDBNull(LogIn), "", LogIn)
                    mvarLastLogOut = IIf(IsDBNull(LogOut), "", LogOut)
                    mvarLastLoggedNode = IIf(IsDBNull(Node), 0, Node)
                    Me.LogIn = Now
                    Me.LogOut = DBNull.Value
                    Me.Node = CurrentNodeID
                    If mvarLoginSoftwareId = 1 Then
                        If Me.UserType = Solroza.Banking.CBS.Enums.EnumClass.FIUserType.iNormalUser Then
                            ' The terminal is bound to this user only when a terminal record
                            ' exists for the node.
                            rtn = Terminals.GetRecord(CurrentNodeID, False)
                            If rtn Then Terminals.UpdateUserForTerminal(Me.mvarCode, CurrentNodeID, True)
                        End If
                        With bLogInHist
                            .StartTime = Now
                            .Status = 1
                            .TerminalNo = CurrentNodeID
                            .UserId = Me.code
                            .AppServerName = Me.mvarAppServerName
                            .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                        End With
                        bLogInHist = Nothing
                        ' The stored login state is written through UpdateLoginDetails, with the
                        ' node just logged in from, rather than through InsertUpdateRecord.
                        rtn = rsData.UpdateLoginDetails(Me.code, Me.LoggedIn, CurrentNodeID)
                    End If
                End If
            End If

            Exit Function

        Catch ex As Exception

            Throw LANVOVEXError(ex, "LoginStatus", g_modName)

        Finally
            rsData = Nothing
            bLogInHist = Nothing
            objBankPara = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the CBSPasswordType app setting, where only the exact string 2 selects cbs_vb. A
    ''' missing setting, any other value or any error while reading the configuration falls back to
    ''' cbs_net.
    ''' </summary>
    Private Function GetCBSPasswordType() As CBSPasswordTypeEnum
        Try
            GetCBSPasswordType = CBSPasswordTypeEnum.cbs_net
            'CBSPasswordType = 2 denotes VB Standard Encryption
            If Not System.Configuration.ConfigurationManager.AppSettings("CBSPasswordType") Is Nothing Then
                If System.Configuration.ConfigurationManager.AppSettings("CBSPasswordType") = "2" Then
                    GetCBSPasswordType = CBSPasswordTypeEnum.cbs_vb
                End If
            End If
        Catch ex As Exception
            GetCBSPasswordType = CBSPasswordTypeEnum.cbs_net
        End Try
    End Function
    ''' <summary>
    ''' Ends the session on the given node and marks the user logged out at the current time, then
    ''' saves through UpdateLogoutDetails. Login history is closed only when that save returns True
    ''' and a history record exists for the node and user, and the save's result is returned.
    ''' </summary>
    Public Function DoLogOut(ByVal NodeID As Short) As Boolean
        Dim rtn As Boolean
        Dim objBLogHist As bLoginHistory
        Dim dbTerminals As New bTerminals
        Try

            ' Only normal users were bound to a terminal at login, so only they are unbound here.
            If Me.UserType = Solroza.Banking.CBS.Enums.EnumClass.FIUserType.iNormalUser Then
                rtn = dbTerminals.GetRecord(NodeID, False)
                If rtn Then dbTerminals.UpdateUserForTerminal(0, NodeID, False)
            End If

            LoggedIn = 0
            LogOut = Now
            ' Raised for the save below and lowered after it, so InsertUpdateRecord would not call
            ' RecordChanges in between.
            EditWhileLogOut = True

            rtn = UpdateLogoutDetails(code)
            If rtn Then
                objBLogHist = New bLoginHistory
                ' History is looked up by the user's stored Node rather than the NodeID argument;
                ' the two differ if the user last logged in from another node.
                If objBLogHist.GetRecord(Node, code) Then
                    objBLogHist.UpdateLoginLog(Node, code)
                End If
                objBLogHist = Nothing
            End If
            EditWhileLogOut = False
            DoLogOut = rtn

        Catch ex As Exception

            Throw LANVOVEXError(ex, "DoLogout", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's user list filtered by name and branch. The defaults, an empty name
    ''' and branch 0, are passed through unchanged, and errors are rethrown with the name included
    ''' in the method label.
    ''' </summary>
    Public Function GetListByName(Optional ByVal Name As String = "", Optional ByVal Branch As Integer = 0) As DataTable
        Try
            Dim rsData As New CBSData.dUsers
            Dim rsList As New DataTable

            rsList = rsData.ListByName(Name, Branch)

            GetListByName = rsList

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetListByName(" & Name & ")", g_modName)

        End Try
    End Function
End Class
