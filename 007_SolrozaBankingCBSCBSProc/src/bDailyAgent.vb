' Keeps one daily agent record in memory, loading it from and saving it back through dDailyAgent.
' GetRecord or GetRecordByLoginId fills rsMain, and FillProperties copies Rows(0) into the
' properties. FillRs copies the properties back into that same row before
' dDailyAgent.InsertUpdateRecord saves it. rsMain is shared state, so an update must follow a
' GetRecord on the same instance: StoreToHistory compares the loaded row with the edited
' properties, logs each changed field in a change-history batch and marks the record unauthorised.
' PassReject then approves the record or rejects it, restoring old values from that batch. The
' login password is kept encrypted in the row and as plain text in LoginPSW, and each failed check
' appends a message ending in "|" to ErrorStr.
Imports Solroza.Banking.CBS.CBSData

Public Class bDailyAgent
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError on every rethrow, together with the failing method's
    ''' name.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDailyAgent"

    Private mvarBranchCode As Integer
    Private mvarCode As Integer
    Private mvarAgentName As String
    ''' <summary>
    ''' Record state compared with DataIndicatorEnum values (diTransactionFlag, diUnAuthorised,
    ''' diDeletedTransaction) and with 0, which is used for a new record that was never authorised.
    ''' </summary>
    Private mvarIndicator As Short
    Private mvarAccountCode As Double
    Private mvarCollectionAccount As Double
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value when the column is null; FillRs converts it
    ''' with GetDateForDB before writing.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarLastCreditDate As Object
    Private mvarCommPattern As String
    Private mvarCommSubPatternNo As String
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarIsAuthorised As Byte

    ''' <summary>
    ''' Change-history batch number, fetched once per instance by StoreToHistory while it is still 0
    ''' and reused for later updates made through the same object.
    ''' </summary>
    Private iCorrectionBatchID As Integer

    Private mvarSecurityDepAcno As Double
    Private mvarTDSApplicable As Short
    Private mvarAllowDebit As Decimal
    Private mvarLoginID As String
    Private mvarLoginPSW As String
    ''' <summary>
    ''' Encrypted password exactly as read by FillProperties. FillRs writes it back unchanged when
    ''' LoginPSW is empty, and StoreToHistory compares the row against it.
    ''' </summary>
    Private OrigLoginPSWEncrypted As String
    Private mvarDailyLimit As Double
    Private mvarTotalLimit As Double

    Private mvarCommPatternForLien As String
    Private mvarCommSubPatternNoForLien As String
    Private mvarErrorStr As String
    ''' <summary>
    ''' Set while PassReject runs; InsertUpdateRecord skips StoreToHistory in Update mode while it
    ''' is True.
    ''' </summary>
    Private mvarIsForPassReject As Boolean
    ''' <summary>
    ''' When True, an Update skips StoreToHistory, so no history is written and Indicator is left as
    ''' the caller set it.
    ''' </summary>
    Private mvarIsForBalanceUpdate As Boolean
    Public Property IsForBalanceUpdate() As Boolean
        Get
            IsForBalanceUpdate = mvarIsForBalanceUpdate
        End Get
        Set(ByVal value As Boolean)
            mvarIsForBalanceUpdate = value
        End Set
    End Property

    Public Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal value As String)
            mvarErrorStr = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property

    Public Property AgentName() As String
        Get
            AgentName = mvarAgentName
        End Get
        Set(ByVal value As String)
            mvarAgentName = value
        End Set
    End Property

    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal value As Short)
            mvarIndicator = value
        End Set
    End Property

    Public Property AccountCode() As Double
        Get
            AccountCode = mvarAccountCode
        End Get
        Set(ByVal value As Double)
            mvarAccountCode = value
        End Set
    End Property

    Public Property CollectionAccount() As Double
        Get
            CollectionAccount = mvarCollectionAccount
        End Get
        Set(ByVal value As Double)
            mvarCollectionAccount = value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Public Property LastCreditDate() As Object
        Get
            LastCreditDate = mvarLastCreditDate
        End Get
        Set(ByVal value As Object)
            mvarLastCreditDate = value
        End Set
    End Property

    Public Property CommPattern() As String
        Get
            CommPattern = mvarCommPattern
        End Get
        Set(ByVal value As String)
            mvarCommPattern = value
        End Set
    End Property

    Public Property CommSubPatternNo() As String
        Get
            CommSubPatternNo = mvarCommSubPatternNo
        End Get
        Set(ByVal value As String)
            mvarCommSubPatternNo = value
        End Set
    End Property

    ''' <summary>
    ''' Mapped to the "operator" column. PassReject refuses to act when this equals the supervisor
    ''' id passed in.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    ''' <summary>
    ''' PassReject writes 1 into this column on a pass. FillRs writes the value as it is, including
    ''' 0.
    ''' </summary>
    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal value As Byte)
            mvarIsAuthorised = value
        End Set
    End Property

    Public Property SecurityDepAcno() As Double
        Get
            SecurityDepAcno = mvarSecurityDepAcno
        End Get
        Set(ByVal value As Double)
            mvarSecurityDepAcno = value
        End Set
    End Property

    Public Property TDSApplicable() As Short
        Get
            TDSApplicable = mvarTDSApplicable
        End Get
        Set(ByVal value As Short)
            mvarTDSApplicable = value
        End Set
    End Property

    Public Property AllowDebit() As Decimal
        Get
            AllowDebit = mvarAllowDebit
        End Get
        Set(ByVal value As Decimal)
            mvarAllowDebit = value
        End Set
    End Property

    ''' <summary>
    ''' FillProperties gives 0 for any non-numeric column value, not only for null.
    ''' </summary>
    Public Property DailyLimit() As Double
        Get
            Return mvarDailyLimit
        End Get
        Set(ByVal value As Double)
            mvarDailyLimit = value
        End Set
    End Property

    Public Property TotalLimit() As Double
        Get
            Return mvarTotalLimit
        End Get
        Set(ByVal value As Double)
            mvarTotalLimit = value
        End Set
    End Property
    Public Property LoginID() As String
        Get
            LoginID = mvarLoginID
        End Get
        Set(ByVal value As String)
            mvarLoginID = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the decrypted plain text after a load. FillRs encrypts it on save, and
    ''' GetRecordByLoginId compares it with the supplied password.
    ''' </summary>
    Public Property LoginPSW() As String
        Get
            LoginPSW = mvarLoginPSW
        End Get
        Set(ByVal value As String)
            mvarLoginPSW = value
        End Set
    End Property
    Public Property CommPatternForLien() As String
        Get
            CommPatternForLien = mvarCommPatternForLien
        End Get
        Set(ByVal value As String)
            mvarCommPatternForLien = value
        End Set
    End Property

    Public Property CommSubPatternNoForLien() As String
        Get
            CommSubPatternNoForLien = mvarCommSubPatternNoForLien
        End Get
        Set(ByVal value As String)
            mvarCommSubPatternNoForLien = value
        End Set
    End Property

    ''' <summary>
    ''' Working table for the single agent row. Every method here reads and writes Rows(0) only, so
    ''' a row must be loaded or added before FillProperties, FillRs, StoreToHistory or PassReject
    ''' touch it.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Holds the blank row that InsertUpdateRecord adds to rsMain when inserting.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties. Null numbers become 0, null strings become "",
    ''' and null dates stay DBNull.Value. The table must contain at least one row.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                BranchCode = CInt(IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode")))
                Code = CInt(IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code")))
                AgentName = CStr(IIf(IsDBNull(.Rows(0).Item("AgentName")), "", .Rows(0).Item("AgentName")))
                Indicator = CShort(IIf(IsDBNull(.Rows(0).Item("Indicator")), 0, .Rows(0).Item("Indicator")))
                AccountCode = CDbl(IIf(IsDBNull(.Rows(0).Item("AccountCode")), 0, .Rows(0).Item("AccountCode")))
                CollectionAccount = CDbl(IIf(IsDBNull(.Rows(0).Item("CollectionAccount")), 0, .Rows(0).Item("CollectionAccount")))
                EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
                LastCreditDate = IIf(IsDBNull(.Rows(0).Item("LastCreditDate")), DBNull.Value, .Rows(0).Item("LastCreditDate"))
                CommPattern = CStr(IIf(IsDBNull(.Rows(0).Item("CommPattern")), "", .Rows(0).Item("CommPattern")))
                CommSubPatternNo = CStr(IIf(IsDBNull(.Rows(0).Item("CommSubPatternNo")), "", .Rows(0).Item("CommSubPatternNo")))
                Operator_Renamed = CInt(IIf(IsDBNull(.Rows(0).Item("operator")), 0, .Rows(0).Item("operator")))
                Supervisor = CInt(IIf(IsDBNull(.Rows(0).Item("supervisor")), 0, .Rows(0).Item("supervisor")))
                IsAuthorised = CByte(IIf(IsDBNull(.Rows(0).Item("IsAuthorised")), 0, .Rows(0).Item("IsAuthorised")))
                SecurityDepAcno = CDbl(IIf(IsDBNull(.Rows(0).Item("SecurityDepAcno")), 0, .Rows(0).Item("SecurityDepAcno")))
                TDSApplicable = CShort(IIf(IsDBNull(.Rows(0).Item("TDSApplicable")), 0, .Rows(0).Item("TDSApplicable")))
                AllowDebit = CDec(IIf(IsDBNull(.Rows(0).Item("AllowDebit")), 0, .Rows(0).Item("AllowDebit")))
                LoginID = CStr(IIf(IsDBNull(.Rows(0).Item("loginid")), "", .Rows(0).Item("loginid")))
                ' Uses IsNumeric instead of IsDBNull, so a null value and text such as "abc" both
                ' give 0.
                DailyLimit = CDbl(IIf(IsNumeric(.Rows(0)("DailyLimit")) = False, 0, .Rows(0)("DailyLimit")))
                TotalLimit = CDbl(IIf(IsNumeric(.Rows(0)("TotalLimit")) = False, 0, .Rows(0)("TotalLimit")))
                ' A null or whitespace-only stored password clears both the plain and the
                ' encrypted copies, so FillRs writes DBNull unless a new LoginPSW is set.
                If IsDBNull(.Rows(0).Item("loginpsw")) OrElse Trim(CStr(.Rows(0).Item("loginpsw"))) = "" Then
                    mvarLoginPSW = ""
                    OrigLoginPSWEncrypted = ""
                Else
                    ' Keeps the stored ciphertext so FillRs can write it back unchanged and
                    ' StoreToHistory can detect a change.
                    OrigLoginPSWEncrypted = CStr(rsMain.Rows(0).Item("loginpsw"))
                    ' IIf evaluates both branches, so Decrypt3Des always runs here; the null case
                    ' was already handled by the If above.
                    mvarLoginPSW = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("loginpsw")), "", New Solroza.General.clsFunctions().Decrypt3Des(CStr(rsMain.Rows(0).Item("loginpsw")), Solroza.General.clsFunctions.eSoftware.swCBS)))
                End If
                CommPatternForLien = CStr(IIf(IsDBNull(.Rows(0).Item("CommPatternForLien")), "", .Rows(0).Item("CommPatternForLien")))
                CommSubPatternNoForLien = CStr(IIf(IsDBNull(.Rows(0).Item("CommSubPatternNoForLien")), "", .Rows(0).Item("CommSubPatternNoForLien")))
            End With
        Catch ex As Exception
            ' Wraps the exception with the method and module names and rethrows it, so callers
            ' never get a partial result.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into Rows(0), turning 0 or "" into DBNull
    ''' for most columns. For example, CollectionAccount 0 is stored as null, while AccountCode 0 is
    ''' stored as 0.
    ''' </summary>
    Private Sub FillRs()
        Dim lclsFunc As Solroza.General.clsFunctions
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Rows(0).Item("AgentName") = IIf(AgentName = "", DBNull.Value, AgentName)
                ' A Short value is never DBNull, so this writes the current Indicator as it is.
                .Rows(0).Item("Indicator") = IIf(IsDBNull(Indicator), 0, Indicator)
                .Rows(0).Item("AccountCode") = CDbl(AccountCode)
                .Rows(0).Item("CollectionAccount") = IIf(CollectionAccount = 0, DBNull.Value, CollectionAccount)
                .Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)
                .Rows(0).Item("LastCreditDate") = GetDateForDB(LastCreditDate)
                .Rows(0).Item("CommPattern") = IIf(CommPattern = "", DBNull.Value, CommPattern)
                ' The null test uses CommPattern, not CommSubPatternNo. With CommPattern "" and
                ' CommSubPatternNo "2", the sub-pattern is stored as null.
                .Rows(0).Item("CommSubPatternNo") = IIf(CommPattern = "", DBNull.Value, CommSubPatternNo)
                .Rows(0).Item("operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("IsAuthorised") = IIf(IsAuthorised = 0, 0, IsAuthorised)
                .Rows(0).Item("SecurityDepAcno") = IIf(mvarSecurityDepAcno = 0, DBNull.Value, mvarSecurityDepAcno)
                .Rows(0).Item("TDSApplicable") = CShort(mvarTDSApplicable)
                .Rows(0).Item("AllowDebit") = CDec(mvarAllowDebit)
                .Rows(0).Item("loginid") = CStr(mvarLoginID)
                .Rows(0).Item("DailyLimit") = CDbl(mvarDailyLimit)
                .Rows(0).Item("TotalLimit") = CDbl(mvarTotalLimit)
                ' Prefixing "" turns Nothing into "", so a password that was never set counts as
                ' empty.
                If "" & mvarLoginPSW = "" Then
                    ' An empty LoginPSW keeps whatever ciphertext was loaded, so clearing the
                    ' property never erases a stored password. A record loaded without a password
                    ' stays null.
                    .Rows(0).Item("loginpsw") = IIf(OrigLoginPSWEncrypted = "", DBNull.Value, OrigLoginPSWEncrypted)
                Else
                    lclsFunc = New Solroza.General.clsFunctions
                    ' A non-empty plain-text password is encrypted again on every save, even when
                    ' it did not change.
                    .Rows(0).Item("loginpsw") = CStr(lclsFunc.Encrypt3Des(LoginPSW, Solroza.General.clsFunctions.eSoftware.swCBS))
                    lclsFunc = Nothing
                End If
                .Rows(0).Item("CommPatternForLien") = IIf(CommPatternForLien = "", DBNull.Value, CommPatternForLien)
                .Rows(0).Item("CommSubPatternNoForLien") = IIf(CommSubPatternNoForLien = "", DBNull.Value, CommSubPatternNoForLien)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        Finally
            lclsFunc = Nothing
        End Try
    End Sub

    Private Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Loads one agent by branch and code using the data layer's condition, fills the properties,
    ''' and then checks the record state against the reason given. On any failure it appends a
    ''' message to ErrorStr and returns False. For example, with reason gRrAuthPass and Indicator
    ''' diTransactionFlag, Msg0400 is added and False is returned. rsMain keeps the fetched row even
    ''' when the state check fails.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, _
        ByVal pAgentCode As Integer, _
        Optional ByVal pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.ForEqual, _
        Optional ByVal PGetRecReason As Enums.EnumClass.GetRecordReasonEnum = Enums.EnumClass.GetRecordReasonEnum.gRrFill, _
        Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim lclsDataList As dDailyAgent
        Try
            ' Cleared on each call, so ErrorStr only reports this lookup. Later checks append to
            ' it.
            ErrorStr = ""
            lclsDataList = New dDailyAgent
            rsMain = lclsDataList.GetRecord(pBranchCode, pAgentCode, pGetCondition, "", dt)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True

                ' Authorisation requires a record that is already in the diTransactionFlag state.
                If PGetRecReason = Enums.EnumClass.GetRecordReasonEnum.gRrAuthorisation Then
                    If Indicator <> Enums.EnumClass.DataIndicatorEnum.diTransactionFlag Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0398") & "|"
                        GetRecord = False
                        Return False
                    End If
                ElseIf PGetRecReason = Enums.EnumClass.GetRecordReasonEnum.gRrAuthDelete Or PGetRecReason = Enums.EnumClass.GetRecordReasonEnum.gRrUnAuthDelete Then
                    ' Both delete reasons require Indicator 0.
                    If Indicator <> 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0399") & "|"
                        GetRecord = False
                        Return False
                    End If
                ElseIf PGetRecReason = Enums.EnumClass.GetRecordReasonEnum.gRrAuthPass Or PGetRecReason = Enums.EnumClass.GetRecordReasonEnum.gRrAuthReject Then
                    ' Pass or reject requires a record waiting as diUnAuthorised.
                    If Indicator <> Enums.EnumClass.DataIndicatorEnum.diUnAuthorised Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0400") & "|"
                        GetRecord = False
                        Return False
                    End If
                End If
            Else
                ' No row was found. FillProperties is not called, so the properties keep their
                ' earlier values.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0401") & "|"
                GetRecord = False
                Return False
            End If
            ' Any other reason, including the default gRrFill, succeeds without checking
            ' Indicator.
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            lclsDataList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through the data layer. Update assumes rsMain still holds the row
    ''' loaded by GetRecord before the properties were edited, because StoreToHistory reads the old
    ''' values from it. UpdateMode is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim lclsDataList As dDailyAgent
        Try
            lclsDataList = New dDailyAgent
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Used to get a table with the data layer's columns. GetRecord also resets
                ' ErrorStr and leaves Msg0401 in it when no row comes back, and its return value
                ' is ignored.
                Call GetRecord(0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' New records start with Indicator 0, the state that PassReject and the delete
                ' reasons in GetRecord treat as not yet authorised.
                Indicator = 0

            ElseIf UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                ' Pass/reject and balance updates skip history. Any other update logs each changed
                ' field, and if at least one changed, the record becomes diUnAuthorised and must
                ' be passed again.
                If Not mvarIsForPassReject Then
                    If Not mvarIsForBalanceUpdate Then
                        Call StoreToHistory()
                        If bChangesFnd Then
                            Indicator = Enums.EnumClass.DataIndicatorEnum.diUnAuthorised
                        End If
                    End If
                End If
            End If
            ' Must come after StoreToHistory, because FillRs overwrites the old values in Rows(0)
            ' that the comparison reads.
            FillRs()
            ' The data layer's result is returned as it is; the batch id and Indicator chosen
            ' above are saved in the same call.
            Return lclsDataList.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        Finally
            lclsDataList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and condition straight to the data layer and returns its table.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.ForEqual) As DataTable
        Try
            Dim lclsDataList As New dDailyAgent
            GetList = lclsDataList.GetList(pBranchCode, pGetCondition)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs the business checks before a save and stops at the first failure, leaving one message
    ''' in ErrorStr. With pChkCode True, any existing row for BranchCode and Code fails with
    ''' Msg0431, so that mode accepts only codes not yet saved. IsChkForCodeOnly stops after that
    ''' code check.
    ''' </summary>
    Public Function IsValid(Optional ByVal IsChkForCodeOnly As Boolean = False, Optional ByVal pChkCode As Boolean = True) As Boolean
        Dim lclsDailyAgent As CBSData.dDailyAgent
        Dim objDT As DataTable
        Dim objAcc As bAccounts
        Dim lclsDailyDepositTransaction As bDailyDepositTransaction
        Try
            lclsDailyAgent = New CBSData.dDailyAgent
            objAcc = New bAccounts
            lclsDailyDepositTransaction = New bDailyDepositTransaction
            ' Looks up the current BranchCode and Code with condition 0. ErrorStr is cleared after
            ' this call.
            objDT = lclsDailyAgent.GetRecord(BranchCode, Code, 0, "", Nothing)
            ErrorStr = ""
            If pChkCode Then

                ' A Nothing table counts as valid and returns True at once, skipping the account
                ' and name checks.
                If objDT Is Nothing Then
                    Return True
                End If

                If objDT.Rows.Count <> 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0431") & "|"
                    Return False
                End If
            End If

            If IsChkForCodeOnly = True Then
                Return True
            End If

            If lclsDailyDepositTransaction.GetPendingEntriesOfComm(Code, BranchCode) IsNot Nothing Then
                'Code is already used in some tranaction..
            End If

            ' The deposit account must exist, pass IsValidAccount, and have BaseType 2 or 3, or
            ' BaseType 1 with AcType 2. For example, BaseType 1 with AcType 1 fails with Msg0403.
            If objAcc.GetRecord(AccountCode, Nothing, 0, 0, True, True) Then
                If objAcc.IsValidAccount Then
                    If objAcc.BaseType = 2 Or objAcc.BaseType = 3 Or (objAcc.BaseType = 1 And objAcc.AcType = 2) Then
                    Else
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0403"), AccountCode) & "|"
                        Return False
                    End If
                Else
                    ' The account object's own ErrorStr is appended directly, without a "|" added
                    ' here.
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0404"), AccountCode) & objAcc.ErrorStr
                    Return False
                End If
            Else
                ' Two messages are appended for this failure: a literal English line and Msg0405.
                ErrorStr = ErrorStr & " Account Code for Deposit on Daily Deposit is not valid !|"
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0405") & "|"
                Return False
            End If

            ' objAcc is reused and reloaded with the collection account. The rule here is
            ' stricter: only BaseType 2 or 3, with no BaseType 1 exception.
            If objAcc.GetRecord(CollectionAccount, Nothing, 0, 0, True, True) Then
                If objAcc.IsValidAccount Then
                    If objAcc.BaseType = 2 Or objAcc.BaseType = 3 Then
                    Else
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0406"), CollectionAccount) & "|"
                        Return False
                    End If
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0407"), CollectionAccount) & objAcc.ErrorStr
                    Return False
                End If
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0408") & "|"
                Return False
            End If

            ' The security deposit account is optional and is checked only when above 0. It must
            ' be BaseType 6, have SchemeNature "R" in any letter case, and must not have
            ' DepositMaster.Status 9.
            If SecurityDepAcno > 0 Then
                If objAcc.GetRecord(SecurityDepAcno, 1, 0, 0, True, True) Then
                    If objAcc.BaseType <> 6 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0409") & "|"
                        Return False
                    ElseIf objAcc.DepositMaster.SchemeNature.ToUpper <> "R" Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0410") & "|"
                        Return False
                    ElseIf objAcc.DepositMaster.Status = 9 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0411") & "|"
                        Return False
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0412") & "|"
                    Return False
                End If
            End If

            ' Appending "" guards against Nothing, and Trim makes a name made only of spaces fail.
            If Trim(AgentName & "") = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0413") & "|"
                Return False
            End If

            ' Every failure above returns at once, and ErrorStr was cleared after the lookup, so
            ' reaching this point yields True.
            If ErrorStr = "" Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            objAcc = Nothing
            lclsDailyAgent = Nothing
            lclsDailyDepositTransaction = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's unauthorised list for the branch, defaulting to condition gRecLE
    ''' and passing pSpr through.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.gRecLE, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Dim lclsDataList As New dDailyAgent
            GetUnAuthorisedList = lclsDataList.GetUnAuthorisedList(pBranchCode, pGetCondition, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Approves or rejects a pending agent change for supervisor pSpr. The operator who made the
    ''' change cannot act on it (Msg0414). On a pass, the row becomes diTransactionFlag with
    ''' IsAuthorised 1. On a reject, an edited record gets its old values back from the history
    ''' batch, while a never-authorised new record (Indicator 0) is marked deleted. The row is saved
    ''' directly from rsMain without FillRs, so only the columns set here change.
    ''' </summary>
    Public Function PassReject(ByVal pntPassReject As Enums.EnumClass.TransactionPassRejectEnum, ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pSpr As Short, ByVal pLngHistoryBatchId As Integer) As Boolean
        Try
            mvarIsForPassReject = True
            Dim lclsDailyAgent As New CBSData.dDailyAgent
            Dim lclsChangeHistory As New CBSData.dChangeHistory

            ' Uses the default gRrFill reason, so GetRecord does no state check; the branches
            ' below rely on the Indicator column instead.
            If GetRecord(pBranchCode, pAgentCode) Then
                If Operator_Renamed = pSpr Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0414") & "|"
                    Return False
                Else
                    ' Only the value 1 means pass; any other value takes the reject path.
                    If pntPassReject = 1 Then
                        Supervisor = pSpr
                        rsMain.Rows(0)("Supervisor") = pSpr
                        rsMain.Rows(0)("Indicator") = Enums.EnumClass.DataIndicatorEnum.diTransactionFlag
                        rsMain.Rows(0)("IsAuthorised") = 1
                    Else
                        Supervisor = pSpr

                        If rsMain.Rows(0)("Indicator") = Enums.EnumClass.DataIndicatorEnum.diUnAuthorised Then
                            ' Must run before the Indicator is reset, because it writes the logged
                            ' old values into Rows(0) of rsMain, which is then saved below.
                            RestoreOldValuesOnReject(pLngHistoryBatchId, pBranchCode, pAgentCode)
                            Call lclsChangeHistory.UpdateCorrectionBatch(pLngHistoryBatchId, 0, pSpr, "", False)
                            ' Rejecting an edit returns the record to the authorised state with
                            ' its old values, instead of deleting it.
                            Indicator = Enums.EnumClass.DataIndicatorEnum.diTransactionFlag
                            rsMain.Rows(0)("Indicator") = Enums.EnumClass.DataIndicatorEnum.diTransactionFlag
                        ElseIf rsMain.Rows(0)("Indicator") = 0 Then
                            ' A new record that is rejected before ever being authorised is marked
                            ' diDeletedTransaction.
                            rsMain.Rows(0)("Indicator") = Enums.EnumClass.DataIndicatorEnum.diDeletedTransaction
                        End If
                    End If
                    PassReject = lclsDailyAgent.InsertUpdateRecord(rsMain)
                End If
            Else
                PassReject = False
            End If
            ' The batch is updated only after the save succeeded. A rejected edit updates it
            ' twice: once above with 0 and once here with the branch code.
            If PassReject Then
                Call lclsChangeHistory.UpdateCorrectionBatch(pLngHistoryBatchId, pBranchCode, pSpr, "", False)
            End If
            lclsDailyAgent = Nothing
            mvarIsForPassReject = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Set by StoreToHistory when any tracked field differs. InsertUpdateRecord reads it to decide
    ''' whether the record becomes unauthorised.
    ''' </summary>
    Private bChangesFnd As Boolean
    ''' <summary>
    ''' Compares the loaded values in Rows(0) of rsMain with the current properties and adds one
    ''' change entry per differing field to batch iCorrectionBatchID. Each entry holds the old and
    ''' new values plus readable descriptions. DailyLimit, TotalLimit, CommSubPatternNo, the dates
    ''' and the lien patterns are not compared, so editing only those leaves the record's state
    ''' unchanged.
    ''' </summary>
    Private Function StoreToHistory() As Boolean
        Try
            Dim lclschangehistory As bChangeHistory
            Dim dteEntryDate As DateTime
            Dim objRunningNumber As New bRunningNumbers

            bChangesFnd = False
            ' An Integer compared with Nothing tests for 0, so a new batch number is fetched only
            ' on the first update made through this instance.
            If iCorrectionBatchID = Nothing Then
                iCorrectionBatchID = objRunningNumber.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End If

            lclschangehistory = New bChangeHistory

            Dim strOldCommPattern As String
            Dim strOldLoginId As String
            Dim strOldLoginPSW As String

            Dim dblOldSecurityDepAcno As Double
            Dim shortOldTDSApplicable As Short
            Dim OldAccountCode As Double
            Dim OldCollectionAccount As Double
            Dim OldAllowDebit As Decimal

            With rsMain
                ' Old values are null-defaulted the same way FillProperties does, so a null column
                ' and a property of 0 or "" compare as equal.
                strOldCommPattern = CStr(IIf(IsDBNull(.Rows(0).Item("CommPattern")), "", .Rows(0).Item("CommPattern")))
                dblOldSecurityDepAcno = CDbl(IIf(IsDBNull(.Rows(0).Item("SecurityDepAcno")), 0, .Rows(0).Item("SecurityDepAcno")))
                shortOldTDSApplicable = CShort(IIf(IsDBNull(.Rows(0).Item("TDSApplicable")), 0, .Rows(0).Item("TDSApplicable")))
                OldAccountCode = CDbl(IIf(IsDBNull(.Rows(0).Item("AccountCode")), 0, .Rows(0).Item("AccountCode")))
                OldCollectionAccount = CDbl(IIf(IsDBNull(.Rows(0).Item("CollectionAccount")), 0, .Rows(0).Item("CollectionAccount")))
                OldAllowDebit = CDec(IIf(IsDBNull(.Rows(0).Item("AllowDebit")), 0, .Rows(0).Item("AllowDebit")))
                strOldLoginId = CStr(IIf(IsDBNull(.Rows(0).Item("loginid")), "", .Rows(0).Item("loginid")))
                strOldLoginPSW = CStr(IIf(IsDBNull(.Rows(0).Item("loginpsw")), "", .Rows(0).Item("loginpsw")))

                ' rsMain still holds the loaded values here, because FillRs runs only after
                ' StoreToHistory returns.
                If .Rows(0).Item("Code") <> Code Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "Code", CStr(.Rows(0).Item("Code")), "Old Code : " & .Rows(0).Item("Code"), _
                        CStr(Code), "New Code Number: " & CStr(Code), 0, 0, dteEntryDate, Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If .Rows(0).Item("AgentName") <> AgentName Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "AgentName", CStr(.Rows(0).Item("AgentName")), "Old Agent Name: " & .Rows(0).Item("AgentName"), _
                        AgentName, "New Agent Name: " & AgentName, 0, 0, dteEntryDate, Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If OldAccountCode <> AccountCode Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "AccountCode", CStr(OldAccountCode), "Old Account Code: " & OldAccountCode, _
                        CStr(AccountCode), "New Account Code: " & AccountCode, 0, 0, dteEntryDate, _
                        Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If OldCollectionAccount <> CollectionAccount Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "CollectionAccount", CStr(OldCollectionAccount), "Old Collection Account: " & OldCollectionAccount, _
                        CStr(CollectionAccount), "New Collection Account: " & CollectionAccount, 0, 0, dteEntryDate, _
                        Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If strOldCommPattern <> CommPattern Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "CommPattern", strOldCommPattern, "Old Commission Pattern: " & strOldCommPattern, _
                        CommPattern, "New Commission Pattern: " & CommPattern, 0, 0, dteEntryDate, _
                        Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If dblOldSecurityDepAcno <> SecurityDepAcno Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "SecurityDepAcno", CStr(dblOldSecurityDepAcno), "Old Security Dep A/c: " & dblOldSecurityDepAcno, _
                        CStr(SecurityDepAcno), "New Security Dep A/c: " & SecurityDepAcno, 0, 0, dteEntryDate, _
                        Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                ' The descriptions show Yes/No instead of the number. For example, old 0 and new 1
                ' are logged as "No" and "Yes".
                If shortOldTDSApplicable <> TDSApplicable Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "TDSApplicable", CStr(shortOldTDSApplicable), "Old TDS Applicable Value: " & IIf(shortOldTDSApplicable = 0 Or IsDBNull(.Rows(0).Item("TDSApplicable")), "No", "Yes"), _
                        CStr(TDSApplicable), "New TDS Applicable Value: " & IIf(TDSApplicable = 0, "No", "Yes"), 0, 0, dteEntryDate, _
                        Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If OldAllowDebit <> AllowDebit Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "AllowDebit", CStr(OldAllowDebit), "Old Allow Debit Value: " & OldAllowDebit, _
                        CStr(AllowDebit), "New Allow Debit Value: " & AllowDebit, 0, 0, dteEntryDate, _
                        Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If strOldLoginId <> LoginID Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "loginid", strOldLoginId, "Old loginid Value: " & strOldLoginId, _
                        LoginID, "New loginid Value: " & LoginID, 0, 0, dteEntryDate, _
                        Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Compares encrypted forms only. The row still holds the loaded ciphertext at this
                ' point, so a new plain-text LoginPSW is not reflected until FillRs encrypts it.
                If strOldLoginPSW <> OrigLoginPSWEncrypted Then
                    bChangesFnd = True
                    Call lclschangehistory.AddChanges(BranchCode, iCorrectionBatchID, "DailyAgent", _
                        "loginpsw", strOldLoginPSW, "Old login password Value: " & strOldLoginPSW, _
                        .Rows(0).Item("LoginPSW").ToString.Trim, "New login password Value: " & .Rows(0).Item("LoginPSW").ToString.Trim, 0, 0, dteEntryDate, _
                        Operator_Renamed, Supervisor, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                End If

            End With

            lclschangehistory = Nothing

            objRunningNumber = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "StoreToHistory", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reads the change entries for this batch, branch and agent, and writes each OldValue back
    ''' into rsMain. Returns True whenever rsMain has a row, even if the batch is empty, and False
    ''' otherwise. lgAgentCode is a Short, so an agent code outside the Short range throws when it
    ''' is converted on the call.
    ''' </summary>
    Public Function RestoreOldValuesOnReject(ByVal lgBatchId As Integer, ByVal lgBranchId As Integer, ByVal lgAgentCode As Short) As Boolean
        Try
            Dim rsTemp As DataTable
            Dim dtrow As DataRow
            Dim lngFieldCount As Short
            Dim lclschangehistory As New dChangeHistory
            Dim lclsDailyAgent As New dDailyAgent

            rsTemp = lclschangehistory.GetListForDailyAgentByBatchId(lgBatchId, lgBranchId, lgAgentCode)
            If rsMain.Rows.Count <> 0 Then
                If rsTemp.Rows.Count > 0 Then
                    For Each dtrow In rsTemp.Rows
                        For lngFieldCount = 0 To rsMain.Columns.Count - 1
                            ' FieldCode is matched against the column position in rsMain, not the
                            ' column name. For example, FieldCode 3 restores the fourth column, so
                            ' the logged codes must follow the table's column order.
                            If lngFieldCount = dtrow("FieldCode") Then
                                rsMain.Rows(0).Item(lngFieldCount) = dtrow("OldValue")
                                ' The row is saved after each restored field, so one entry leads
                                ' to one save and three entries lead to three.
                                Call lclsDailyAgent.InsertUpdateRecord(rsMain)
                            End If
                        Next
                    Next
                End If
                Return True
            End If
            lclschangehistory = Nothing
            lclsDailyAgent = Nothing
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RestoreOldValuesOnReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the next agent number for the branch, as supplied by the data layer.
    ''' </summary>
    Public Function AutoNo(ByVal branchcode As Integer) As Integer
        Dim Agent As New dDailyAgent
        Try
            AutoNo = Agent.GetAutoNo(branchcode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", g_modName)
        Finally
            Agent = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's grid table. Clearing dt in Finally does not affect the returned
    ''' reference, which is already stored in the function result.
    ''' </summary>
    Public Function GetGridList(ByVal branchcode As Integer) As DataTable
        Dim Agent As dDailyAgent
        Dim dt As DataTable
        Try
            Agent = New dDailyAgent
            dt = Agent.GetGridList(branchcode)
            GetGridList = dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGridList", g_modName)
        Finally
            dt = Nothing
            Agent = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the account name from the data layer for the given number. The error label
    ''' "GetOnlyName" is shared with the two methods below.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal pAccountNumber As Double) As String
        Dim lclsDailyAgent As New dDailyAgent
        Try
            GetOnlyAccName = lclsDailyAgent.GetOnlyAccName(pAccountNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", g_modName)
        Finally
            lclsDailyAgent = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as GetOnlyAccName, but calls the data layer's GetOnlyAccNameFD method.
    ''' </summary>
    Public Function GetOnlyAccNameFD(ByVal pAccountNumber As Double) As String
        Dim lclsDailyAgent As New dDailyAgent
        Try
            GetOnlyAccNameFD = lclsDailyAgent.GetOnlyAccNameFD(pAccountNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", g_modName)
        Finally
            lclsDailyAgent = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as GetOnlyAccName, but calls the data layer's GetOnlyAccNameComm method.
    ''' </summary>
    Public Function GetOnlyAccNameComm(ByVal pAccountNumber As Double) As String
        Dim lclsDailyAgent As New dDailyAgent
        Try
            GetOnlyAccNameComm = lclsDailyAgent.GetOnlyAccNameComm(pAccountNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", g_modName)
        Finally
            lclsDailyAgent = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and condition to the data layer's GetListMergeCodeName and returns its
    ''' table.
    ''' </summary>
    Public Function GetListMergeCodeName(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.ForEqual) As DataTable
        Try
            Dim lclsDataList As New dDailyAgent
            GetListMergeCodeName = lclsDataList.GetListMergeCodeName(pBranchCode, pGetCondition)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListMergeCodeName", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the login id check for this branch and agent to the data layer.
    ''' </summary>
    Public Function IsLoginIdExists(ByVal pBranchCode As Integer, ByVal pAgentCode As Integer, ByVal pLoginId As String) As Boolean
        Try
            Dim dData As New dDailyAgent
            Return dData.IsLoginIdExists(pBranchCode, pAgentCode, pLoginId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLoginIdExists", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Finds an agent by login id alone, then compares the decrypted LoginPSW with pPassword after
    ''' trimming both. For example, a stored " abc " matches an input of "abc". A record with no
    ''' stored password always fails. The properties stay filled from that row even when the
    ''' password check fails.
    ''' </summary>
    Public Function GetRecordByLoginId(ByVal pLoginId As String, ByVal pPassword As String) As Boolean
        Dim objData As dDailyAgent

        Try
            ErrorStr = ""
            objData = New dDailyAgent
            rsMain = objData.GetRecordByLoginId(pLoginId)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()

                If LoginPSW.Trim = "" OrElse LoginPSW.Trim <> pPassword.Trim Then
                    ' ErrorStr is replaced here, not appended to, and the message is a literal
                    ' instead of a resource text.
                    ErrorStr = "Invalid Login Password"
                    Return False
                End If
                GetRecordByLoginId = True
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0401") & "|"
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByLoginId", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks up the agent linked to a user id and copies only Code and AgentName. rsMain and the
    ''' other properties are left untouched. Returns False when no table or no row comes back.
    ''' </summary>
    Public Function GetAgentDetail(ByVal pUserId As Integer) As Boolean
        Dim ldt As New DataTable
        Dim obj As dDailyAgent
        Try
            obj = New dDailyAgent
            ldt = obj.GetAgentDetail(pUserId)
            If Not ldt Is Nothing Then
                If ldt.Rows.Count > 0 Then
                    ' Code is read without a DBNull guard, unlike AgentName below.
                    Code = ldt.Rows(0)("Code")
                    AgentName = CStr(IIf(IsDBNull(ldt.Rows(0)("AgentName")), "", ldt.Rows(0)("AgentName")))
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentDetail", g_modName)
        Finally
            ' The table is cleared and disposed in Finally, which is possible because the needed
            ' values were copied before returning.
            If ldt IsNot Nothing Then
                ldt.Rows.Clear()
                ldt.Dispose()
                ldt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's GetAllAgent table unchanged.
    ''' </summary>
    Public Function GetAllAgent() As DataTable
        Try
            Dim objData = New dDailyAgent
            Return objData.GetAllAgent
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllAgent", g_modName)
        End Try
    End Function

End Class
