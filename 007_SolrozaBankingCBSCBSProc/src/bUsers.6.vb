' Business-layer methods for bank users and portal requests, each creating a dUsers or dPortalInfo
' data object and handing the real database work to it. bUsers encrypts password-history entries
' by one of two schemes, seeds one default administrator per branch, checks for duplicate employee
' IDs, mobile numbers and agent codes, and passes teller and dashboard lists through unchanged.
' Both classes keep their working row in the shared rsMain table. bPortalInfo copies between that
' table and its properties through FillProperties and FillRs. Every failure is rethrown through
' LANVOVEXError, tagged with a method name and module name.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bUsers
    Inherits BusinessCommon
    Implements IDisposable

#Region " Local Variables "

#End Region

#Region " Enums "

    ''' <summary>
    ''' Chooses how password-history values are encrypted; AddInPasswordHistory reads it through
    ''' GetCBSPasswordType.
    ''' </summary>
    Public Enum CBSPasswordTypeEnum
        cbs_net = 1
        cbs_vb = 2
    End Enum

#End Region

    ''' <summary>
    ''' Encrypts both passwords by the active scheme and stores them with the change date, returning
    ''' the data layer's result. If the type matches neither member, both encrypted strings stay
    ''' empty. When both passwords are blank after trimming, the old value stored is the class field
    ''' strOLDPassword rather than an encryption of the blank input.
    ''' </summary>
    Public Function AddInPasswordHistory(ByVal pUserAlpha As String, ByVal pOldPassWord As String, ByVal pNewPassword As String, ByVal pChangeDate As Object) As Boolean

        Dim dUsers As New dUsers

        Try
            Dim CBSType As CBSPasswordTypeEnum = Me.GetCBSPasswordType()
            Dim strOldPass As String = ""
            Dim strNewPass As String = ""

            If (CBSType = CBSPasswordTypeEnum.cbs_net) Then
                ' The key is this object's own AlphaCode in upper case, not pUserAlpha, so the
                ' object must already hold the right user.
                strOldPass = Me.gFunc.EncryptPassword(Trim(pOldPassWord), Me.AlphaCode.ToUpper, General.clsFunctions.eSoftware.swCBS)
                strNewPass = Me.gFunc.EncryptPassword(Trim(pNewPassword), Me.AlphaCode.ToUpper, General.clsFunctions.eSoftware.swCBS)
            ElseIf (CBSType = CBSPasswordTypeEnum.cbs_vb) Then

                ' A local instance shadows the class-level gFunc inside this branch only; the
                ' field is left untouched.
                Dim gFunc As New General.clsFunctions

                strOldPass = gFunc.Encrypt3Des(Trim(pOldPassWord), General.clsFunctions.eSoftware.swCBS)
                strNewPass = gFunc.Encrypt3Des(Trim(pNewPassword), General.clsFunctions.eSoftware.swCBS)

                gFunc = Nothing

            End If

            '---> Changes on 06/05/2008 
            If (pOldPassWord.Trim = "" And pNewPassword.Trim = "") Then strOldPass = strOLDPassword
            '<--- Changes on 06/05/2008 

            If (dUsers.AddInPasswordHistory(pUserAlpha, strOldPass, strNewPass, pChangeDate)) Then
                ' Returns True only when the data layer reports the history row was added.
                Return True
            Else
                Return False
            End If

        Catch exp As Exception
            ' Any failure, including one from encryption, reaches the caller as the wrapped
            ' exception.
            Throw LANVOVEXError(exp, "AddInPasswordHistory", g_modName)
        Finally
            dUsers = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Creates the branch's BRADMIN user only when none exists; an existing admin returns True at
    ''' once, with nothing written.
    ''' </summary>
    Public Function GenerateBranchAdminUser(ByVal pBranchCode As Integer, ByVal pBrAlphaCode As String, ByVal pWorkingDate As Object) As Boolean

        Dim dUsers As New dUsers

        Try
            If (dUsers.CheckBrAdminUserExists(pBranchCode)) Then
                Return True
            End If
            ' Assigns the class field, so later calls on this object see this instance.
            gFunc = New General.clsFunctions

            Dim strPassword As String

            pBrAlphaCode = Trim(pBrAlphaCode)

            If (pBrAlphaCode = "") Then
                ' An empty alpha code falls back to the branch code's digits, converted implicitly
                ' since Option Strict is off.
                pBrAlphaCode = pBranchCode
            End If

            ' Pads short codes with trailing digits of the branch code. Example: branch 123, code
            ' "AB" gives Right("123", 3) = "123", so "AB123". With an empty code, "123" gets
            ' Right("123", 2) and becomes "12323". If the branch code is too short, Right returns
            ' all of it, so "A" with branch 12 becomes "A12" and stays under five characters.
            If (Len(pBrAlphaCode) < 5) Then
                pBrAlphaCode = pBrAlphaCode & Microsoft.VisualBasic.Right(pBranchCode, 5 - Len(pBrAlphaCode))
            End If

            ' The initial password is the padded alpha code encrypted with Encrypt3Des.
            strPassword = gFunc.Encrypt3Des(Trim(pBrAlphaCode), General.clsFunctions.eSoftware.swCBS)

            ' rsMain must come back with the Users columns, because the new row is then filled by
            ' column name.
            GetRecord(0)

            rsMain.Rows.Add()

            With rsMain
                .Rows(0)("BranchCode") = pBranchCode
                .Rows(0)("AlphaCode") = pBrAlphaCode
                .Rows(0)("Name") = "BRADMIN"
                .Rows(0)("Password") = strPassword
                .Rows(0)("PassingLevel") = 1
                .Rows(0)("CreationDate") = CDate(pWorkingDate)
                ' With a frequency of 9999 days, the next line puts DueDate 9999 days after
                ' CreationDate.
                .Rows(0)("ChangeFrequency") = 9999
                .Rows(0)("DueDate") = DateAdd(DateInterval.Day, .Rows(0)("ChangeFrequency"), .Rows(0)("CreationDate"))
                .Rows(0)("MultipleLogin") = 1
                .Rows(0)("Indicator") = 99
                .Rows(0)("Authorised") = 1
            End With

            ' The outcome of the insert is the method's result.
            Return dUsers.InsertUpdateRecord(rsMain)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GenerateBranchAdminUser", g_modName)
        Finally
            dUsers = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Passes the branch's teller GL account list straight from the data layer.
    ''' </summary>
    Public Function GetTellerGLAcList(ByVal pBranchCode As Integer) As DataTable

        Dim dUsers As New dUsers
        Dim dtData As New DataTable

        Try

            dtData = dUsers.GetTellerGLAcList(pBranchCode)

            Return dtData

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetTellerGLAcList", g_modName)

        End Try

    End Function

    ''' <summary>
    ''' An empty Users string is passed on as-is; any filtering is left to the data layer.
    ''' </summary>
    Public Function GetTellerListForHeadCashier(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String, Optional ByVal Users As String = "") As DataTable

        Dim dUsers As dUsers
        Dim dtData As DataTable

        Try

            dUsers = New dUsers
            dtData = dUsers.GetTellerListForHeadCashier(pBranchCode, pCurrencyCode, Users)

            Return dtData

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetTellerListForHeadCashier", g_modName)

        Finally
            dUsers = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Unlike its neighbours, this tags errors with the literal "bUsers" instead of g_modName.
    ''' </summary>
    Public Function GetUserListForDashBoard(ByVal BranchCode As Integer, ByVal Indicator As Integer, ByVal CurrencyCode As String) As DataTable
        Try
            Return New dUsers().GetUserListForDashBoard(BranchCode, Indicator, CurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserListForDashBoard", "bUsers")
        End Try
    End Function

    ''' <summary>
    ''' Records who reset a user's password, from which terminal and client IP, on the given working
    ''' date.
    ''' </summary>
    Public Function AddInPasswordResetHistory(ByVal pUserAlpha As String, ByVal pUserCode As Integer, ByVal pWorkingDate As DateTime, _
                                        ByVal pOpr As Integer, ByVal pTerminal As Integer, ByVal pClientIP As String) As Boolean

        Dim dUsers As New dUsers

        Try

            Return dUsers.AddInPasswordResetHistory(pUserAlpha, pUserCode, pWorkingDate, pOpr, pTerminal, pClientIP)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "AddInPasswordResetHistory", g_modName)
        Finally
            dUsers = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Records a disabled user with the node that triggered it; returns the data layer's insert
    ''' result.
    ''' </summary>
    Public Function AddInUsersDisableHistory(ByVal AlphaCode As String, ByVal NodeID As Integer, ByVal NodeAddress As String, ByVal EntryDate As DateTime) As Boolean

        Dim IsInserted As Boolean = False

        Try

            Dim dUsers As New dUsers
            IsInserted = dUsers.AddInUsersDisableHistory(AlphaCode, NodeID, NodeAddress, EntryDate)
            dUsers = Nothing

            Return IsInserted

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddInUsersDisableHistory", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the branch's teller list as the data layer supplies it.
    ''' </summary>
    Public Function GetBranchTellerList(ByVal pBranchCode As Integer) As DataTable

        Dim dtData As DataTable = Nothing

        Try

            Dim dUsers As New dUsers
            dtData = dUsers.GetBranchTellerList(pBranchCode)
            dUsers = Nothing

            Return dtData

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchTellerList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Loads one user into rsMain and, when a row is found, fills the properties from it; returns
    ''' False when no row matches.
    ''' </summary>
    Public Function getUserRecord(ByVal intUserId As Integer) As Boolean
        Try
            Dim dUsers As New dUsers
            rsMain = dUsers.GetRecord(intUserId)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getUserRecord", g_modName)
        End Try
    End Function

#Region " - Dispose "
    ''' <summary>
    ''' Runs the cleanup once with disposing set, then stops the finalizer from running it again.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    ' NOTE: Leave out the finalizer altogether if this class doesn't 
    ' own unmanaged resources itself, but leave the other methods
    ' exactly as they are. 
    Private Overloads Sub Dispose(ByVal disposing As Boolean)

        ' The disposed flag makes repeated calls do nothing.
        If Not disposed Then
            ' If disposing equals true, dispose all managed 
            ' and unmanaged resources.

            If disposing Then
                ' Child objects are disposed only on an explicit Dispose, not from a finalizer
                ' path.
                If Not BranchMaster Is Nothing Then BranchMaster.Dispose()
                If Not Terminals Is Nothing Then Terminals.Dispose()
            End If

            disposed = True

            gFunc = Nothing
            BranchMaster = Nothing
            Terminals = Nothing

            If Not rsMain Is Nothing Then
                ' Rows are cleared before the table is disposed; the reference is then dropped so
                ' later use fails visibly.
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Returns True when another user already holds this employee ID. Single quotes are doubled so
    ''' the ID stays inside the SQL literal.
    ''' </summary>
    Public Function CheckDuplicateEmployeeID(ByVal mEmployeeId As String, Optional ByVal mUserId As Integer = 0) As Boolean

        Dim dUsers As New dUsers
        Dim rsTemp As New DataTable

        Try

            If mUserId = 0 Then
                rsTemp = dUsers.GetRecord(mUserId, "Select Code From Users where EmployeeId = '" & Replace(mEmployeeId, "'", "''") & "'")
            Else
                ' When editing, the user's own Code is excluded so a record does not count as its
                ' own duplicate.
                rsTemp = dUsers.GetRecord(mUserId, "Select Code From Users where EmployeeId = '" & Replace(mEmployeeId, "'", "''") & "' and Code <> " & mUserId)
            End If

            If rsTemp.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "CheckDuplicate", g_modName)
        Finally
            dUsers = Nothing
            ' The temporary table is emptied and disposed whether the check succeeded or threw.
            If Not rsTemp Is Nothing Then
                If rsTemp.Rows.Count <> 0 Then rsTemp.Rows.Clear()
                rsTemp.Dispose()
            End If
            rsTemp = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same duplicate rule as the employee check, done entirely by the data layer; mUserId 0 means
    ''' a new user.
    ''' </summary>
    Public Function CheckDuplicateMobileNumber(ByVal mMobileNo As String, Optional ByVal mUserId As Integer = 0) As Boolean
        Dim dUsers As New dUsers
        Try

            Return dUsers.CheckDuplicateMobileNumber(mMobileNo, mUserId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateMobileNumber", g_modName)
        Finally
            dUsers = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A nonzero mUserId lets the data layer skip the user being edited.
    ''' </summary>
    Public Function CheckDuplicateDailyAgentCode(ByVal mDailyAgentCode As Integer, Optional ByVal mUserId As Integer = 0) As Boolean
        Dim dUsers As New dUsers
        Try

            Return dUsers.CheckDuplicateDailyAgentCode(mDailyAgentCode, mUserId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateDailyAgentCode", g_modName)
        Finally
            dUsers = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks the data layer whether this user may enter accounts.
    ''' </summary>
    Public Function IsUserAcInputAllow(ByVal mUserId As Integer) As Boolean
        Dim dUsers As New dUsers
        Try

            Return dUsers.IsUserAcInputAllow(mUserId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UserAcInputAllow", g_modName)
        Finally
            dUsers = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's result for recording this user's logout.
    ''' </summary>
    Public Function UpdateLogoutDetails(ByVal UserId As Integer) As Boolean
        Dim dUsers As New dUsers
        Try
            Return dUsers.UpdateLogoutDetails(UserId)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "UpdateLogoutDetails", g_modName)
        Finally
            dUsers = Nothing
        End Try
    End Function
End Class

''' <summary>
''' Holds one portal request and moves it between properties and rsMain for the dPortalInfo data
''' layer.
''' </summary>
Public Class bPortalInfo
    Inherits BusinessCommon

#Region " Local Variables "

    Private mvarCode As Integer
    Private mvarApplicationId As Integer
    Private mvarBranchDetail As String
    Private mvarRemark As String
    Private mvarStatus As Integer

    ''' <summary>
    ''' Used as the module tag in every rethrown error from this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPortalInfo"
    Private rsMain As DataTable = New DataTable
    ''' <summary>
    ''' Cleared at the start of InsertUpdateRecord; nothing shown here sets it afterwards.
    ''' </summary>
    Public ErrorStr As String

#End Region

#Region " New Properties "

    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Public Property code() As Integer
        Get
            Return mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property ApplicationId() As Integer
        Get
            Return mvarApplicationId
        End Get
        Set(ByVal Value As Integer)
            mvarApplicationId = Value
        End Set
    End Property

    Public Property BranchDetail() As String
        Get
            Return mvarBranchDetail
        End Get
        Set(ByVal Value As String)
            mvarBranchDetail = Value
        End Set
    End Property

    Public Property Remark() As String
        Get
            Return mvarRemark
        End Get
        Set(ByVal Value As String)
            mvarRemark = Value
        End Set
    End Property

#End Region

#Region " Get/Set Methods "
    ''' <summary>
    ''' Loads a record by code into rsMain and copies it into the properties when found; called with
    ''' 0 to get an empty table with the right columns.
    ''' </summary>
    Public Function GetRecord(ByRef IntCode As Integer) As Boolean
        Dim dPortalInfo As New dPortalInfo
        Try
            rsMain = dPortalInfo.GetRecord(IntCode)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                Return False
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reads only the first row; a DBNull becomes 0 or "", so values written as null by FillRs come
    ''' back as defaults.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    code = IIf(IsDBNull(.Rows(0)("code")), 0, .Rows(0)("code"))
                    ApplicationId = IIf(IsDBNull(.Rows(0)("ApplicationId")), 0, .Rows(0)("ApplicationId"))
                    Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                    BranchDetail = IIf(IsDBNull(.Rows(0)("BranchDetail")), "", .Rows(0)("BranchDetail"))
                    Remark = IIf(IsDBNull(.Rows(0)("Remark")), "", .Rows(0)("Remark"))
                End With
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row. A zero code and empty strings are stored as
    ''' DBNull, mirroring FillProperties.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            'A Row Should Be added in RecordSet Before Calling this Function
            If rsMain.Rows.Count > 0 Then
                .Rows(0)("Code") = IIf(code = 0, DBNull.Value, code)
                .Rows(0)("ApplicationId") = ApplicationId
                .Rows(0)("Status") = Status
                .Rows(0)("BranchDetail") = IIf(BranchDetail = "", DBNull.Value, BranchDetail)
                .Rows(0)("Remark") = IIf(Remark = "", DBNull.Value, Remark)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Always inserts a new record: a fresh table gets its columns from GetRecord(0), one row is
    ''' added and filled, then Code is overwritten.
    ''' </summary>
    Public Overloads Function InsertUpdateRecord() As Boolean

        Dim blnCheck As Boolean
        Dim dPortalInfo As New dPortalInfo

        Try

            ErrorStr = ""
            rsMain = New DataTable
            GetRecord(0)
            rsMain.Rows.Add()


            FillRs()
            ' The Code comes from GetMaxCode here, so the value FillRs wrote from the code
            ' property is ignored.
            rsMain.Rows(0)("Code") = dPortalInfo.GetMaxCode
            blnCheck = dPortalInfo.InsertUpdateRecord(rsMain)
            ' After a successful save the properties are reloaded from rsMain, so code then holds
            ' the assigned value.
            If blnCheck Then FillProperties()

            Return blnCheck

        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", g_modName)
        Finally
            dPortalInfo = Nothing
        End Try

    End Function
    ''' <summary>
    ''' True only when the data layer reports at least one row affected for the given code.
    ''' </summary>
    Public Function PortalRequestConfirmation(ByVal pCode As Integer) As Boolean
        Dim dportalInfo As New dPortalInfo
        Try
            If dportalInfo.PortalRequestConfirmation(pCode) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", g_modName)
        Finally
            dportalInfo = Nothing
        End Try
    End Function
#End Region

End Class
