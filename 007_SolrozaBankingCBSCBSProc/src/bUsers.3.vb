' Copies a user's in-memory property values into the first row of rsMain and checks those values
' before they are stored. Blank strings, zero numbers and values that are not dates become DBNull,
' so unset fields are written as NULL. IsValid runs every rule instead of stopping at the first
' failure, appending each message to ErrorStr so the caller can show all problems together. FillRs
' does nothing unless rsMain already holds a row, so rsMain must be loaded before it is called.
' Lookups go to dUsers, and any exception is wrapped by LANVOVEXError with the method name and
' g_modName before it is rethrown.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Transactions

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bUsers
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Writes only row 0 of rsMain, and does nothing when rsMain has no rows. rs refers to the same
    ''' DataTable as rsMain, so each assignment changes rsMain itself, and setting rs to Nothing at
    ''' the end leaves rsMain in place.
    ''' </summary>
    Private Sub FillRs()
        Dim rs As DataTable
        If rsMain.Rows.Count > 0 Then
            rs = rsMain
            ' IIf evaluates both branches and returns an Object, so a blank AlphaCode is stored as
            ' NULL and any other value is stored unchanged.
            rs.Rows(0).Item("AlphaCode") = IIf(AlphaCode = "", DBNull.Value, AlphaCode)
            rs.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            ' The password is written as it is, with no blank-to-NULL mapping.
            rs.Rows(0).Item("Password") = mvarPassword
            rs.Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
            rs.Rows(0).Item("Designation") = IIf(Designation = "", DBNull.Value, Designation)
            rs.Rows(0).Item("IdentityNumber") = IIf(IdentityNumber = "", DBNull.Value, IdentityNumber)
            ' Replacing Nothing with DBNull makes the IsDate test below return False, so the
            ' column gets NULL. The property itself is also left holding DBNull. Any value that
            ' IsDate rejects, such as a non-date string, is stored as NULL as well.
            If IsNothing(LogIn) Then
                LogIn = DBNull.Value
            End If
            rs.Rows(0).Item("LogIn") = IIf(IsDate(LogIn), LogIn, DBNull.Value)
            If IsNothing(LogOut) Then
                LogOut = DBNull.Value
            End If
            rs.Rows(0).Item("LogOut") = IIf(IsDate(LogOut), LogOut, DBNull.Value)
            If IsNothing(CreationDate) Then
                CreationDate = DBNull.Value
            End If
            rs.Rows(0).Item("CreationDate") = IIf(IsDate(CreationDate), CreationDate, DBNull.Value)
            If IsNothing(ModificationDate) Then
                ModificationDate = DBNull.Value
            End If
            rs.Rows(0).Item("ModificationDate") = IIf(IsDate(ModificationDate), ModificationDate, DBNull.Value)
            rs.Rows(0).Item("CreatedBy") = IIf(CreatedBy = "", DBNull.Value, CreatedBy)
            rs.Rows(0).Item("AuthorisedBy") = IIf(AuthorisedBy = "", DBNull.Value, AuthorisedBy)
            rs.Rows(0).Item("ChangeFrequency") = IIf(ChangeFrequency = 0, DBNull.Value, ChangeFrequency)
            ' LogOutTime and Indicator are written directly, so a zero here is stored as 0 rather
            ' than NULL.
            rs.Rows(0).Item("LogOutTime") = LogOutTime
            rs.Rows(0).Item("Indicator") = Indicator
            If IsNothing(DueDate) Then
                DueDate = DBNull.Value
            End If
            rs.Rows(0).Item("DueDate") = IIf(IsDate(DueDate), DueDate, DBNull.Value)
            ' Flag and code fields from here on follow the zero-to-NULL rule. For example,
            ' Disabled = 0 is stored as NULL, not 0.
            rs.Rows(0).Item("MultipleLogin") = IIf(MultipleLogin = 0, DBNull.Value, MultipleLogin)
            rs.Rows(0).Item("PassingLevel") = IIf(PassingLevel = 0, DBNull.Value, PassingLevel)
            rs.Rows(0).Item("Node") = Node
            rs.Rows(0).Item("Disabled") = IIf(Disabled = 0, DBNull.Value, Disabled)
            rs.Rows(0).Item("LoggedIn") = mvarLoggedIn
            rs.Rows(0).Item("Authorised") = Authorised
            rs.Rows(0).Item("TellerGLAcno") = IIf(mvarTellerGLAcno = 0, DBNull.Value, mvarTellerGLAcno)
            rs.Rows(0).Item("BioLogin") = IIf(mvarBioLogin = 0, DBNull.Value, mvarBioLogin)
            rs.Rows(0).Item("CashierType") = mvarCashierType
            rs.Rows(0).Item("CurrencyCode") = IIf(String.IsNullOrEmpty(CurrencyCode), DBNull.Value, CurrencyCode)
            rs.Rows(0).Item("UserDeptCode") = IIf(UserDeptCode = 0, DBNull.Value, UserDeptCode)
            rs.Rows(0).Item("MobileNumber") = IIf(String.IsNullOrEmpty(MobileNumber), DBNull.Value, MobileNumber)
            rs.Rows(0).Item("EmployeeID") = IIf(String.IsNullOrEmpty(EmployeeID), DBNull.Value, EmployeeID)
            rs.Rows(0).Item("EmailId") = IIf(String.IsNullOrEmpty(EmailId), DBNull.Value, EmailId)
            rs.Rows(0).Item("PdfInstall") = IIf(PdfInstall = 0, DBNull.Value, PdfInstall)
            rs.Rows(0).Item("UserType") = IIf(UserType = 0, DBNull.Value, UserType)
            rs.Rows(0).Item("WebAllow") = IIf(WebAllow = 0, DBNull.Value, WebAllow)
            rs.Rows(0).Item("SMSAllow") = IIf(SMSAllow = 0, DBNull.Value, SMSAllow)
            rs.Rows(0).Item("SMSPin") = IIf(SMSPin = "", DBNull.Value, SMSPin)
            rs.Rows(0).Item("DailyAgentCode") = IIf(DailyAgentCode = 0, DBNull.Value, DailyAgentCode)
            rs.Rows(0).Item("PrinterName") = IIf(PrinterName = "", DBNull.Value, PrinterName)
            ' These rights and balance-view fields keep zero as 0, because both IIf branches yield
            ' the same value. Unlike the fields above, they are never set to NULL here.
            rs.Rows(0).Item("AcInputAllow") = IIf(AcInputAllow = 0, 0, AcInputAllow)
            rs.Rows(0).Item("BalViewOnEntry") = IIf(BalViewOnEntry = 0, 0, BalViewOnEntry)
            rs.Rows(0).Item("BalViewOnAutho") = IIf(BalViewOnAutho = 0, 0, BalViewOnAutho)
            rs.Rows(0).Item("BalViewOnEnq") = IIf(BalViewOnEnq = 0, 0, BalViewOnEnq)
            rs.Rows(0).Item("ReportRights") = IIf(ReportRights = 0, 0, ReportRights)
            rs.Rows(0).Item("HODCode") = IIf(mvarHODCode = 0, 0, mvarHODCode)
            ' Same Nothing-to-DBNull step as the other dates, so that an unset InActiveDate is
            ' stored as NULL.
            If IsNothing(InActiveDate) Then
                InActiveDate = DBNull.Value
            End If
            rs.Rows(0).Item("InActiveDate") = IIf(IsDate(InActiveDate), InActiveDate, DBNull.Value)
            ' The remaining fields are copied unchanged, with no NULL mapping.
            rs.Rows(0).Item("BankingMethod") = mvarBankingMethod
            rs.Rows(0).Item("StmtViewAlert") = mvarStmtViewAlert
            rs.Rows(0).Item("TrnUntalledAlert") = mvarTrnUntalledAlert
            rs.Rows(0).Item("StopCrossCurrencyCashTrn") = mvarStopCrossCurrencyCashTrn
            rs.Rows(0).Item("PreventDiscreationEntry") = mvarPreventDiscreationEntry
            rs.Rows(0).Item("LoanCollectType") = mvarLoanCollectType
            rs.Rows(0).Item("IsCustRelationManager") = mvarIsCustRelationManager
            rs.Rows(0).Item("ProcesstimeCode") = mvarProcesstimeCode
            rs.Rows(0).Item("HRMSDesignation") = mvarHRMSDesignation
            rs.Rows(0).Item("HRMSDepartment") = mvarHRMSDepartment
            rs.Rows(0).Item("AlertOnLogin") = mvarAlertOnLogin
            rs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Passes 0 and the caller's query text to dUsers.GetRecord and returns that table. The empty
    ''' DataTable created first is replaced by the result.
    ''' </summary>
    Public Function GetUserDefinedList(ByRef UserQry As String) As DataTable
        Dim rsTemp As DataTable
        Dim objUsers As New dUsers
        rsTemp = New DataTable
        Try
            rsTemp = objUsers.GetRecord(0, UserQry)
            GetUserDefinedList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserDefinedList", g_modName)
        Finally
            objUsers = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the result of dUsers.CheckDuplicate for the given initial and holder name. Errors
    ''' are rethrown after being wrapped.
    ''' </summary>
    Public Function CheckDuplicate(ByRef UserInitial As String, ByRef HolderName As String) As Boolean
        Dim objUsers As dUsers
        objUsers = New dUsers
        Try
            CheckDuplicate = objUsers.CheckDuplicate(UserInitial, HolderName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", g_modName)
        Finally
            objUsers = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Starts as True, and every failing rule sets it to False and adds a message, so the result is
    ''' True only when no rule fails. UpdateMode decides whether the alpha-code uniqueness lookup
    ''' runs.
    ''' </summary>
    Public Function IsValid(ByRef UpdateMode As Boolean) As Boolean
        Dim rsTemp As dUsers, strAlphaCode As String
        Dim lCode As Integer
        Dim blnOKtoCheck As Boolean
        Dim blnFault As Boolean
        Dim CardNoFirstDigit As Short
        rsTemp = New dUsers
        Try
            ErrorStr = ""
            IsValid = True
            'name
            If Trim(mvarName) = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0020") & "|"
            End If
            'designation
            If Trim(mvarDesignation) = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0021") & "|"
            End If
            'identity number
            If Trim(mvarIdentityNumber) = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0022") & "|"
            End If
            'alpha code
            If Trim(AlphaCode) = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0023") & "|"
            Else
                ' Uppercasing and trimming make the old-versus-new comparison ignore case and
                ' surrounding spaces.
                strAlphaCode = UCase$(Trim(AlphaCode))
                blnOKtoCheck = True
                ' When updating, uniqueness is checked only if the code has changed, so a user
                ' keeping its own code is not reported as its own duplicate. For example, old
                ' "abc" and new " ABC " skip the lookup.
                If UpdateMode Then
                    blnOKtoCheck = False
                    If UCase$(Trim(strOLDAlphaCode)) <> strAlphaCode Then
                        blnOKtoCheck = True
                    End If
                End If
                If blnOKtoCheck Then
                    If rsTemp.Find(Trim(AlphaCode), lCode) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0024") & "|"
                    End If
                    rsTemp = Nothing
                End If
                blnFault = False
                ' The first character of mvarAlphaCode, once uppercased, must fall in 65–90, which
                ' is A to Z. For example, "7KL" gives 55 and fails, and a leading space gives 32
                ' and fails too.
                CardNoFirstDigit = Asc(mvarAlphaCode.Substring(0, 1).ToUpper)
                If CardNoFirstDigit < 65 Or CardNoFirstDigit > 90 Then
                    blnFault = True
                End If
                If blnFault = True Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0330") & "|"
                End If
            End If
            'branch code
            If LogInBranch = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0026") & "|"
            End If
            If BranchCode = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0027") & "|"
            End If
            'change frequency
            If Val(CStr(mvarChangeFrequency)) < 1 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0028") & "|"
            End If
            If Val(CStr(mvarChangeFrequency)) > 30 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0029") & "|"
            End If
            'logout
            If Val(CStr(LogOutTime)) < 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0030") & "|"
            End If
            If Val(CStr(LogOutTime)) > 300 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0031") & "|"
            End If
            ' Any non-zero user type needs at least one of web or SMS access enabled.
            If UserType <> 0 And WebAllow = 0 And SMSAllow = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & " Either Web or SMS User Required |"
            End If
            ' "0" is treated the same as an empty mobile number. An SMS user must have one, and
            ' any real number given is checked for duplicates using the current code. Unlike the
            ' messages above, these messages are not ended with "|".
            If SMSAllow = 1 And (MobileNumber = "" Or MobileNumber = "0") Then
                IsValid = False
                ErrorStr = ErrorStr & " Mobile Number Required for SMS User |"
            ElseIf MobileNumber <> "" AndAlso MobileNumber <> "0" Then
                If CheckDuplicateMobileNumber(MobileNumber, code) Then
                    ErrorStr = ErrorStr & " Duplicate Mobile Number."
                    IsValid = False
                End If
            End If

            ' A non-empty employee ID is checked for duplicates in the same way.
            If EmployeeID <> "" Then
                If CheckDuplicateEmployeeID(EmployeeID, code) Then
                    ErrorStr = ErrorStr & " Duplicate Employee ID."
                    IsValid = False
                End If

            End If
            ' Daily deposit agents need a non-zero agent code, which must also not be a duplicate.
            ' Other user types skip this check.
            If UserType = EnumClass.FIUserType.iDailyDepositAgent Then
                If DailyAgentCode = 0 Then
                    ErrorStr = ErrorStr & " Daily Deposit Agent Code can not be blank."
                    IsValid = False
                Else
                    If CheckDuplicateDailyAgentCode(DailyAgentCode, code) Then
                        ErrorStr = ErrorStr & " Duplicate Daily Deposit Agent Code."
                        IsValid = False
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception raised during validation is wrapped and rethrown, so no partial result
            ' is returned.
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    Public Sub SaveAll()

    End Sub
End Class
