' Loads user data through the data layer and copies one user's row into this object's fields.
' GetListUser passes its two integers to a new CBSData.dUsers and returns whatever table comes
' back. FillProperties reads only the first row of rsMain, which other code of the class must load
' before calling it, and substitutes 0, an empty string or DBNull.Value for each null column. Both
' methods rethrow any exception wrapped by LANVOVEXError with the method name and g_modName, so
' callers see which module and method failed.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bUsers
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' This name is passed to LANVOVEXError so that wrapped errors show which module raised them.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bUsers"

#Region " Property Declarations "
    ''' <summary>
    ''' Applies no filtering or checks of its own. The returned table is exactly what
    ''' dUsers.GetListUser produces for the given users value and branch code.
    ''' </summary>
    Public Function GetListUser(ByVal users As Integer, ByVal PBranchCode As Integer) As DataTable
        Try
            Dim obj As New CBSData.dUsers
            ' This empty table is replaced on the next line, so the caller gets the data layer's
            ' result as is, including Nothing if that is what the data layer returns.
            Dim dt As New DataTable
            dt = obj.GetListUser(users, PBranchCode)
            Return dt
        Catch ex As Exception
            ' Any failure, including one raised inside dUsers, reaches the caller wrapped rather
            ' than as the raw exception.
            Throw LANVOVEXError(ex, "GetListUser", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Only row 0 is read, so extra rows in rsMain are ignored. When rsMain has no rows, nothing is
    ''' assigned and every field keeps its earlier value. A missing column name or an rsMain of
    ''' Nothing throws and is wrapped at the Catch.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    ' IIf evaluates both branches, so the column is read even when it is null. The
                    ' null test decides only which value is stored. For example, a null code gives
                    ' 0, and a code of 15 gives 15.
                    code = IIf(IsDBNull(.Rows(0)("code")), 0, .Rows(0)("code"))
                    AlphaCode = IIf(IsDBNull(.Rows(0)("AlphaCode")), "", .Rows(0)("AlphaCode"))
                    BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                    ' The same Password column fills both fields, so right after loading,
                    ' mvarPassword and strOLDPassword are equal. strOLDPassword keeps the loaded
                    ' value even if mvarPassword is changed later.
                    mvarPassword = IIf(IsDBNull(.Rows(0)("Password")), "", .Rows(0)("Password"))
                    strOLDPassword = IIf(IsDBNull(.Rows(0)("Password")), "", .Rows(0)("Password"))
                    Name = IIf(IsDBNull(.Rows(0)("Name")), "", .Rows(0)("Name"))
                    Designation = IIf(IsDBNull(.Rows(0)("Designation")), "", .Rows(0)("Designation"))
                    IdentityNumber = IIf(IsDBNull(.Rows(0)("IdentityNumber")), "", .Rows(0)("IdentityNumber"))
                    ' Date-like columns fall back to DBNull.Value rather than a default date. The
                    ' properties that receive them must therefore accept DBNull as well as a date.
                    LogIn = IIf(IsDBNull(.Rows(0)("LogIn")), DBNull.Value, .Rows(0)("LogIn"))
                    LogOut = IIf(IsDBNull(.Rows(0)("LogOut")), DBNull.Value, .Rows(0)("LogOut"))
                    CreationDate = IIf(IsDBNull(.Rows(0)("CreationDate")), DBNull.Value, .Rows(0)("CreationDate"))
                    ModificationDate = IIf(IsDBNull(.Rows(0)("ModificationDate")), DBNull.Value, .Rows(0)("ModificationDate"))
                    CreatedBy = IIf(IsDBNull(.Rows(0)("CreatedBy")), "", .Rows(0)("CreatedBy"))
                    AuthorisedBy = IIf(IsDBNull(.Rows(0)("AuthorisedBy")), "", .Rows(0)("AuthorisedBy"))
                    ChangeFrequency = IIf(IsDBNull(.Rows(0)("ChangeFrequency")), 0, .Rows(0)("ChangeFrequency"))
                    LogOutTime = IIf(IsDBNull(.Rows(0)("LogOutTime")), 0, .Rows(0)("LogOutTime"))
                    Indicator = IIf(IsDBNull(.Rows(0)("Indicator")), 0, .Rows(0)("Indicator"))
                    DueDate = IIf(IsDBNull(.Rows(0)("DueDate")), DBNull.Value, .Rows(0)("DueDate"))
                    MultipleLogin = IIf(IsDBNull(.Rows(0)("MultipleLogin")), 0, .Rows(0)("MultipleLogin"))
                    PassingLevel = IIf(IsDBNull(.Rows(0)("PassingLevel")), 0, .Rows(0)("PassingLevel"))
                    Node = IIf(IsDBNull(.Rows(0)("Node")), 0, .Rows(0)("Node"))
                    Disabled = IIf(IsDBNull(.Rows(0)("Disabled")), 0, .Rows(0)("Disabled"))
                    LoggedIn = IIf(IsDBNull(.Rows(0)("LoggedIn")), 0, .Rows(0)("LoggedIn"))
                    Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                    mvarTellerGLAcno = IIf(IsDBNull(.Rows(0)("TellerGLAcno")), 0, .Rows(0)("TellerGLAcno"))
                    mvarBioLogin = IIf(IsDBNull(.Rows(0)("BioLogin")), 0, .Rows(0)("BioLogin"))
                    ' The null test uses "CashierType" and the read uses "CashierTYpe". DataTable
                    ' column lookup falls back to a case-insensitive match, so both resolve to the
                    ' same column unless two columns differ only by case.
                    mvarCashierType = IIf(IsDBNull(.Rows(0)("CashierType")), 0, .Rows(0)("CashierTYpe"))
                    CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                    UserDeptCode = IIf(IsDBNull(.Rows(0)("UserDeptCode")), 0, .Rows(0)("UserDeptCode"))
                    MobileNumber = IIf(IsDBNull(.Rows(0)("MobileNumber")), "", .Rows(0)("MobileNumber"))
                    EmployeeID = IIf(IsDBNull(.Rows(0)("EmployeeID")), "", .Rows(0)("EmployeeID"))
                    EmailId = IIf(IsDBNull(.Rows(0)("EmailId")), "", .Rows(0)("EmailId"))
                    PdfInstall = IIf(IsDBNull(.Rows(0)("PdfInstall")), 0, .Rows(0)("PdfInstall"))
                    UserType = IIf(IsDBNull(.Rows(0)("UserType")), 0, .Rows(0)("UserType"))
                    WebAllow = IIf(IsDBNull(.Rows(0)("WebAllow")), 0, .Rows(0)("WebAllow"))
                    SMSAllow = IIf(IsDBNull(.Rows(0)("SMSAllow")), 0, .Rows(0)("SMSAllow"))
                    SMSPin = IIf(IsDBNull(.Rows(0)("SMSPin")), "", .Rows(0)("SMSPin"))
                    DailyAgentCode = IIf(IsDBNull(.Rows(0)("DailyAgentCode")), 0, .Rows(0)("DailyAgentCode"))
                    PrinterName = IIf(IsDBNull(.Rows(0)("PrinterName")), "", .Rows(0)("PrinterName"))
                    AcInputAllow = IIf(IsDBNull(.Rows(0)("AcInputAllow")), 0, .Rows(0)("AcInputAllow"))
                    BalViewOnEntry = IIf(IsDBNull(.Rows(0)("BalViewOnEntry")), 0, .Rows(0)("BalViewOnEntry"))
                    BalViewOnAutho = IIf(IsDBNull(.Rows(0)("BalViewOnAutho")), 0, .Rows(0)("BalViewOnAutho"))
                    BalViewOnEnq = IIf(IsDBNull(.Rows(0)("BalViewOnEnq")), 0, .Rows(0)("BalViewOnEnq"))
                    ReportRights = IIf(IsDBNull(.Rows(0)("ReportRights")), 0, .Rows(0)("ReportRights"))
                    ' The lower-case "hodcode" resolves to the column through that same
                    ' case-insensitive lookup.
                    HODCode = IIf(IsDBNull(.Rows(0)("hodcode")), 0, .Rows(0)("hodcode"))
                    InActiveDate = IIf(IsDBNull(.Rows(0)("InActiveDate")), DBNull.Value, .Rows(0)("InActiveDate"))
                    BankingMethod = IIf(IsDBNull(.Rows(0)("BankingMethod")), 0, .Rows(0)("BankingMethod"))
                    StmtViewAlert = IIf(IsDBNull(.Rows(0)("StmtViewAlert")), 0, .Rows(0)("StmtViewAlert"))
                    TrnUntalledAlert = IIf(IsDBNull(.Rows(0)("TrnUntalledAlert")), 0, .Rows(0)("TrnUntalledAlert"))
                    StopCrossCurrencyCashTrn = IIf(IsDBNull(.Rows(0)("StopCrossCurrencyCashTrn")), 0, .Rows(0)("StopCrossCurrencyCashTrn"))
                    PreventDiscreationEntry = IIf(IsDBNull(.Rows(0)("PreventDiscreationEntry")), 0, .Rows(0)("PreventDiscreationEntry"))
                    LoanCollectType = IIf(IsDBNull(.Rows(0)("LoanCollectType")), 0, .Rows(0)("LoanCollectType"))
                    IsCustRelationManager = IIf(IsDBNull(.Rows(0)("IsCustRelationManager")), 0, .Rows(0)("IsCustRelationManager"))
                    ProcesstimeCode = IIf(IsDBNull(.Rows(0)("ProcesstimeCode")), 0, .Rows(0)("ProcesstimeCode"))
                    AlertOnLogin = IIf(IsDBNull(.Rows(0)("AlertOnLogin")), 0, .Rows(0)("AlertOnLogin"))
                    HRMSDesignation = IIf(IsDBNull(.Rows(0)("HRMSDesignation")), 0, .Rows(0)("HRMSDesignation"))
                    HRMSDepartment = IIf(IsDBNull(.Rows(0)("HRMSDepartment")), 0, .Rows(0)("HRMSDepartment"))
                End With
            End If
        Catch ex As Exception
            ' Errors from the row reads, such as an unknown column or a type mismatch on
            ' assignment, are wrapped with this method's name.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub


#End Region
End Class
