' Business object for one agent record of the CBS processing layer. GetRecord and
' GetRecordByLoginId load a row from dRDAgent into rsMain, and FillProperties copies it into the
' properties. Callers edit the properties and call IsValid, which checks the linked accounts
' through bAccounts. InsertUpdateRecord then runs change detection, copies the properties back
' into rsMain with FillRs, and saves through dRDAgent. rsMain row 0 is the shared state, so every
' update, pass or reject needs a successfully loaded record first. The Indicator column moves
' through states: 0 on insert, 2 after a changed update, 1 on pass, and on reject either 9 or back
' to 1.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.General

Public Class bRDAgent
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed with the method name to LANVOVEXError, so every exception rethrown from
    ''' this class carries both labels.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bRDAgent"

    Dim mvarBranchCode As Integer               'local copy
    Dim mvarCode As Integer               'local copy
    Dim mvarAgentName As String          'local copy
    Dim mvarIndicator As Short              'local copy
    Dim mvarAccountCode As Double              'local copy
    Dim mvarCollectionAccount As Double              'local copy
    Dim mvarEntryDate As Object              'local copy
    Dim mvarLastCreditDate As Object              'local copy
    Dim mvarCommPattern As String          'local copy
    Dim mvarCommSubPatternNo As String          'local copy
    Dim mvarOperator As Integer
    Dim mvarSupervisor As Integer               'local copy
    Dim mvarIsAuthorised As Byte        'local copy
    ''' <summary>
    ''' Batch number from bRunningNumbers. It is taken only while this is 0, so one instance reuses
    ''' the same batch id for every later StoreToHistory call.
    ''' </summary>
    Dim iCorrectionBatchID As Integer
    Dim mvarSecurityDepAcno As Double
    Dim mvarTDSApplicable As Short
    Dim mvarAllowDebit As Decimal
    Dim mvarLoginID As String
    Dim mvarLoginPSW As String
    ''' <summary>
    ''' The loginpsw cipher text exactly as loaded. FillRs writes it back unchanged when LoginPSW is
    ''' blank, and StoreToHistory compares against it.
    ''' </summary>
    Dim OrigLoginPSWEncrypted As String

    Dim mvarCommPatternForLien As String          'local copy
    Dim mvarCommSubPatternNoForLien As String          'local copy

    Dim mvarErrorStr As String 'local copy
    'To Check If Pass Reject Routine is Calling PassReject in the Class
    Dim mvarIsForPassReject As Boolean
    'To Check If the call is being made To update Balances on the Records e.g. Data Update From Excel... 
    Dim mvarIsForBalanceUpdate As Boolean
    ''' <summary>
    ''' When True, InsertUpdateRecord skips StoreToHistory in update mode, so the save does not move
    ''' Indicator to 2 whatever fields changed.
    ''' </summary>
    Public Property IsForBalanceUpdate() As Boolean
        Get
            IsForBalanceUpdate = mvarIsForBalanceUpdate
        End Get
        Set(ByVal Value As Boolean)
            mvarIsForBalanceUpdate = Value
        End Set
    End Property
    ''' <summary>
    ''' Messages accumulate here, each followed by "|". GetRecord, IsValid and GetRecordByLoginId
    ''' clear it at their start, so read it right after the call that failed.
    ''' </summary>
    Public Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal Value As String)
            mvarErrorStr = Value
        End Set
    End Property

    'local variable to hold the resultset
    Dim rsMain As New DataTable
    ''' <summary>
    ''' Set by StoreToHistory when any compared field differs from the loaded row.
    ''' InsertUpdateRecord reads it to decide whether Indicator becomes 2.
    ''' </summary>
    Dim bChangesFnd As Boolean

    ''' <summary>
    ''' Holds the blank row that InsertUpdateRecord appends to rsMain in insert mode.
    ''' </summary>
    Dim dr As DataRow

    Public Property BranchCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BranchCode
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BranchCode = 5
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Code() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Code
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Code = 5
            mvarCode = Value
        End Set
    End Property


    Public Property AgentName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AgentName
            AgentName = mvarAgentName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AgentName = 5
            mvarAgentName = Value
        End Set
    End Property


    ''' <summary>
    ''' Record state as the code uses it: insert sets 0, an update with changes sets 2, pass sets 1,
    ''' and reject sets 9 (from 0) or 1 (from 2). GetRecord checks it against the requested reason.
    ''' </summary>
    Public Property Indicator() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Indicator
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Indicator = 5
            mvarIndicator = Value
        End Set
    End Property


    Public Property AccountCode() As Double
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AccountCode
            AccountCode = mvarAccountCode
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AccountCode = 5
            mvarAccountCode = Value
        End Set
    End Property


    Public Property CollectionAccount() As Double
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CollectionAccount
            CollectionAccount = mvarCollectionAccount
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CollectionAccount = 5
            mvarCollectionAccount = Value
        End Set
    End Property


    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value. FillProperties stores DBNull for a null
    ''' column, and FillRs passes the value through GetDateForDB.
    ''' </summary>
    Public Property EntryDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.EntryDate
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.EntryDate = 5
            mvarEntryDate = Value
        End Set
    End Property


    Public Property LastCreditDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.LastCreditDate
            LastCreditDate = mvarLastCreditDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LastCreditDate = 5
            mvarLastCreditDate = Value
        End Set
    End Property


    Public Property CommPattern() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CommPattern
            CommPattern = mvarCommPattern
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CommPattern = 5
            mvarCommPattern = Value
        End Set
    End Property


    ''' <summary>
    ''' Saved only together with CommPattern: FillRs writes NULL here whenever CommPattern is empty,
    ''' whatever this holds.
    ''' </summary>
    Public Property CommSubPatternNo() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CommSubPatternNo
            CommSubPatternNo = mvarCommSubPatternNo
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CommSubPatternNo = 5
            mvarCommSubPatternNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Id of the user who saved the record. PassReject refuses when the passing supervisor has this
    ''' same id, and FillRs stores 0 as NULL.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Operator
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Operator = 5
            mvarOperator = Value
        End Set
    End Property


    Public Property Supervisor() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Supervisor
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Supervisor = 5
            mvarSupervisor = Value
        End Set
    End Property


    ''' <summary>
    ''' Set to 1 by a pass in PassReject, which writes the column directly into rsMain rather than
    ''' through this property.
    ''' </summary>
    Public Property IsAuthorised() As Byte
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.IsAuthorised
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Byte)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.IsAuthorised = 5
            mvarIsAuthorised = Value
        End Set
    End Property


    ''' <summary>
    ''' Optional linked deposit account. IsValid checks it only when greater than 0, and FillRs
    ''' stores 0 as NULL.
    ''' </summary>
    Public Property SecurityDepAcno() As Double
        Get
            SecurityDepAcno = mvarSecurityDepAcno
        End Get
        Set(ByVal Value As Double)
            mvarSecurityDepAcno = Value
        End Set
    End Property
    Public Property TDSApplicable() As Short
        Get
            TDSApplicable = mvarTDSApplicable
        End Get
        Set(ByVal Value As Short)
            mvarTDSApplicable = Value
        End Set
    End Property
    Public Property AllowDebit() As Decimal
        Get
            AllowDebit = mvarAllowDebit
        End Get
        Set(ByVal Value As Decimal)
            mvarAllowDebit = Value
        End Set
    End Property


    Public Property LoginID() As String
        Get
            LoginID = mvarLoginID
        End Get
        Set(ByVal Value As String)
            mvarLoginID = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the decrypted plain text after FillProperties. FillRs encrypts it with Encrypt3Des on
    ''' save, and a blank value keeps the stored cipher instead of clearing it.
    ''' </summary>
    Public Property LoginPSW() As String
        Get
            LoginPSW = mvarLoginPSW
        End Get
        Set(ByVal Value As String)
            mvarLoginPSW = Value
        End Set
    End Property



    Public Property CommPatternForLien() As String
        Get
            CommPatternForLien = mvarCommPatternForLien
        End Get
        Set(ByVal Value As String)
            mvarCommPatternForLien = Value
        End Set
    End Property


    Public Property CommSubPatternNoForLien() As String
        Get
            CommSubPatternNoForLien = mvarCommSubPatternNoForLien
        End Get
        Set(ByVal Value As String)
            mvarCommSubPatternNoForLien = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row. Null
    ''' columns become 0, "" or DBNull.Value depending on the type. This is the reverse of FillRs,
    ''' which turns those same 0 and "" values back into NULL.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTmp As DataTable

        Try

            ' rsTmp is only an alias of rsMain; no copy is made.
            rsTmp = rsMain

            ' IIf evaluates both branches before choosing, so the raw column is always read. The
            ' DBNull test only picks which value is assigned.
            BranchCode = IIf(IsDBNull(rsTmp.Rows(0).Item("BranchCode")), 0, rsTmp.Rows(0).Item("BranchCode"))
            Code = IIf(IsDBNull(rsTmp.Rows(0).Item("Code")), 0, rsTmp.Rows(0).Item("Code"))
            AgentName = IIf(IsDBNull(rsTmp.Rows(0).Item("AgentName")), "", rsTmp.Rows(0).Item("AgentName"))
            Indicator = IIf(IsDBNull(rsTmp.Rows(0).Item("Indicator")), 0, rsTmp.Rows(0).Item("Indicator"))
            AccountCode = IIf(IsDBNull(rsTmp.Rows(0).Item("AccountCode")), 0, rsTmp.Rows(0).Item("AccountCode"))
            CollectionAccount = IIf(IsDBNull(rsTmp.Rows(0).Item("CollectionAccount")), 0, rsTmp.Rows(0).Item("CollectionAccount"))
            ' Dates keep DBNull.Value rather than a default, so a null date stays null when FillRs
            ' sends it through GetDateForDB.
            EntryDate = IIf(IsDBNull(rsTmp.Rows(0).Item("EntryDate")), DBNull.Value, rsTmp.Rows(0).Item("EntryDate"))
            LastCreditDate = IIf(IsDBNull(rsTmp.Rows(0).Item("LastCreditDate")), DBNull.Value, rsTmp.Rows(0).Item("LastCreditDate"))
            CommPattern = IIf(IsDBNull(rsTmp.Rows(0).Item("CommPattern")), "", rsTmp.Rows(0).Item("CommPattern"))
            CommSubPatternNo = IIf(IsDBNull(rsTmp.Rows(0).Item("CommSubPatternNo")), "", rsTmp.Rows(0).Item("CommSubPatternNo"))
            Operator_Renamed = IIf(IsDBNull(rsTmp.Rows(0).Item("operator")), 0, rsTmp.Rows(0).Item("operator"))
            Supervisor = IIf(IsDBNull(rsTmp.Rows(0).Item("supervisor")), 0, rsTmp.Rows(0).Item("supervisor"))
            IsAuthorised = IIf(IsDBNull(rsTmp.Rows(0).Item("IsAuthorised")), 0, rsTmp.Rows(0).Item("IsAuthorised"))
            SecurityDepAcno = IIf(IsDBNull(rsTmp.Rows(0).Item("SecurityDepAcno")), 0, rsTmp.Rows(0).Item("SecurityDepAcno"))
            TDSApplicable = IIf(IsDBNull(rsTmp.Rows(0).Item("TDSApplicable")), 0, rsTmp.Rows(0).Item("TDSApplicable"))
            AllowDebit = IIf(IsDBNull(rsTmp.Rows(0).Item("AllowDebit")), 0, rsTmp.Rows(0).Item("AllowDebit"))
            LoginID = IIf(IsDBNull(rsTmp.Rows(0).Item("loginid")), "", rsTmp.Rows(0).Item("loginid"))
            ' A null or all-blank password clears both the plain and the saved cipher. FillRs then
            ' writes NULL back unless a new password is set.
            If IsDBNull(rsTmp.Rows(0).Item("loginpsw")) OrElse Trim(rsTmp.Rows(0).Item("loginpsw")) = "" Then
                mvarLoginPSW = ""
                OrigLoginPSWEncrypted = ""
            Else
                OrigLoginPSWEncrypted = rsMain.Rows(0).Item("loginpsw")
                mvarLoginPSW = IIf(IsDBNull(rsMain.Rows(0).Item("loginpsw")), "", New Solroza.General.clsFunctions().Decrypt3Des(rsMain.Rows(0).Item("loginpsw"), Solroza.General.clsFunctions.eSoftware.swCBS))
            End If
            CommPatternForLien = IIf(IsDBNull(rsTmp.Rows(0).Item("CommPatternForLien")), "", rsTmp.Rows(0).Item("CommPatternForLien"))
            CommSubPatternNoForLien = IIf(IsDBNull(rsTmp.Rows(0).Item("CommSubPatternNoForLien")), "", rsTmp.Rows(0).Item("CommSubPatternNoForLien"))

            rsTmp = Nothing
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain ahead of a save. Zero or empty values for codes,
    ''' names, accounts, patterns, operator and supervisor are stored as NULL. AccountCode,
    ''' TDSApplicable, AllowDebit and loginid are written as they are.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTmp As DataTable
        Dim objFn As Solroza.General.clsFunctions

        Try
            rsTmp = rsMain

            ' Example: BranchCode 0 writes DBNull.Value, and BranchCode 12 writes 12.
            rsTmp.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            rsTmp.Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
            rsTmp.Rows(0).Item("AgentName") = IIf(AgentName = "", DBNull.Value, AgentName)
            ' Indicator is a Short, so IsDBNull returns False and the current Indicator value is
            ' written.
            rsTmp.Rows(0).Item("Indicator") = IIf(IsDBNull(Indicator), 0, Indicator)
            ' Written even when 0, unlike CollectionAccount on the next line, which turns 0 into
            ' NULL.
            rsTmp.Rows(0).Item("AccountCode") = AccountCode
            rsTmp.Rows(0).Item("CollectionAccount") = IIf(CollectionAccount = 0, DBNull.Value, CollectionAccount)
            rsTmp.Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)
            rsTmp.Rows(0).Item("LastCreditDate") = GetDateForDB(LastCreditDate)
            rsTmp.Rows(0).Item("CommPattern") = IIf(CommPattern = "", DBNull.Value, CommPattern)
            ' Tested on CommPattern, not CommSubPatternNo. With CommPattern "" and
            ' CommSubPatternNo "2", both columns become NULL.
            rsTmp.Rows(0).Item("CommSubPatternNo") = IIf(CommPattern = "", DBNull.Value, CommSubPatternNo)
            rsTmp.Rows(0).Item("operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            rsTmp.Rows(0).Item("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            ' Both branches give the same result, so IsAuthorised is stored as it stands.
            rsTmp.Rows(0).Item("IsAuthorised") = IIf(IsAuthorised = 0, 0, IsAuthorised)
            rsTmp.Rows(0).Item("SecurityDepAcno") = IIf(mvarSecurityDepAcno = 0, DBNull.Value, mvarSecurityDepAcno)
            rsTmp.Rows(0).Item("TDSApplicable") = mvarTDSApplicable
            rsTmp.Rows(0).Item("AllowDebit") = mvarAllowDebit
            rsTmp.Rows(0).Item("loginid") = mvarLoginID
            ' Appending "" makes a Nothing password count as blank. In that case the cipher
            ' captured at load is written back, or NULL if there was none. A non-blank value is
            ' encrypted afresh.
            If mvarLoginPSW & "" = "" Then
                rsTmp.Rows(0).Item("loginpsw") = IIf(OrigLoginPSWEncrypted = "", DBNull.Value, OrigLoginPSWEncrypted)
            Else
                objFn = New Solroza.General.clsFunctions
                rsTmp.Rows(0).Item("loginpsw") = objFn.Encrypt3Des(LoginPSW, Solroza.General.clsFunctions.eSoftware.swCBS)
                objFn = Nothing
            End If
            rsTmp.Rows(0).Item("CommPatternForLien") = IIf(CommPatternForLien = "", DBNull.Value, CommPatternForLien)
            rsTmp.Rows(0).Item("CommSubPatternNoForLien") = IIf(CommSubPatternNoForLien = "", DBNull.Value, CommSubPatternNoForLien)

            rsTmp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        Finally
            objFn = Nothing
        End Try
    End Sub

    Private Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Loads one agent by branch and code into rsMain and the properties, then checks Indicator
    ''' against the reason. The default GetForAdd skips all checks. GetForModify needs 1,
    ''' GetForDelete and GetForAuthorise need 0, and GetForDisplay and GetForCorrection need 2.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAgentCode As Integer, Optional ByVal pGetCondition As GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.GreaterOrEqual, Optional ByVal PGetRecReason As GetRecordReasonEnum = Enums.EnumClass.GetRecordReasonEnum.GetForAdd, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objRDAgent As dRDAgent
        Try
            ErrorStr = ""
            objRDAgent = New dRDAgent
            ' The condition, the empty string and the optional table are passed straight to
            ' dRDAgent.GetRecord. rsMain is replaced by whatever table it returns.
            rsMain = objRDAgent.GetRecord(pBranchCode, pAgentCode, pGetCondition, "", dt)
            ' The row count is used as a Boolean: any nonzero count counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                ' The properties are already filled at this point, so a False from a state
                ' mismatch still leaves the found record's values in the properties.
                If PGetRecReason = GetRecordReasonEnum.GetForModify Then
                    If Me.Indicator <> 1 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0398") & "|"
                        GetRecord = False
                        Exit Function
                    End If
                ElseIf PGetRecReason = GetRecordReasonEnum.GetForDelete Or PGetRecReason = GetRecordReasonEnum.GetForAuthorise Then
                    If Me.Indicator <> 0 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0399") & "|"
                        GetRecord = False
                        Exit Function
                    End If
                ElseIf PGetRecReason = GetRecordReasonEnum.GetForDisplay Or PGetRecReason = GetRecordReasonEnum.GetForCorrection Then
                    If Me.Indicator <> 2 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0400") & "|"
                        GetRecord = False
                        Exit Function
                    End If
                End If
            Else
                ' No row matched, so Msg0401 is appended and the properties keep their earlier
                ' values.
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0401") & "|"
                GetRecord = False
                Exit Function
            End If
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objRDAgent = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. Update mode needs a record already loaded into rsMain by
    ''' GetRecord. Insert builds a fresh row instead. Update mode, unless a pass/reject or balance
    ''' update is running, first compares against the loaded row to decide whether Indicator moves
    ''' to 2.
    ''' </summary>
    Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objRDAgent As dRDAgent

        Try

            objRDAgent = New dRDAgent

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Insert starts from a new table. GetRecord(0, 0) then loads rsMain from the data
                ' layer, giving it the columns that NewRow and FillRs need.
                rsMain = New DataTable
                GetRecord(0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' Every new record starts at Indicator 0, the state PassReject handles on pass or
                ' reject.
                Me.Indicator = 0
            End If

            ' StoreToHistory has to run before FillRs. It compares rsMain, which still holds the
            ' loaded values, with the edited properties, and FillRs would overwrite those values.
            If UpdateMode = DataUpdateEnum.Update AndAlso Not mvarIsForPassReject Then
                If Not mvarIsForBalanceUpdate Then
                    Call StoreToHistory()
                    If bChangesFnd Then
                        Me.Indicator = 2
                    End If
                End If
            End If

            ' From here rsMain row 0 holds the new values, and dRDAgent.InsertUpdateRecord decides
            ' the result.
            FillRs()

            Dim blnResult As Boolean
            blnResult = objRDAgent.InsertUpdateRecord(rsMain)
            Return blnResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objRDAgent = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and condition to dRDAgent.GetList and returns its table; any error is
    ''' rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.GreaterOrEqual) As DataTable
        Dim objRDAgent As dRDAgent

        Try
            objRDAgent = New dRDAgent

            Return objRDAgent.GetList(pBranchCode, pGetCondition)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Checks the current properties before a save and stops at the first failure with a message in
    ''' ErrorStr. With pChkCode, an existing record for BranchCode and Code is refused.
    ''' IsChkForCodeOnly stops after that check. Otherwise the deposit account, collection account,
    ''' optional security deposit account and agent name are checked in turn.
    ''' </summary>
    Function IsValid(Optional ByVal IsChkForCodeOnly As Boolean = False, Optional ByVal pChkCode As Boolean = True) As Boolean
        Dim objRDAgent As dRDAgent
        ' This local rsMain hides the class field, so validation does not replace the record
        ' loaded by GetRecord.
        Dim rsMain As DataTable
        Dim objClsAccounts As bAccounts
        Dim objcls As bDailyDepositTransaction

        Try
            objRDAgent = New dRDAgent
            objClsAccounts = New bAccounts
            objcls = New bDailyDepositTransaction

            rsMain = objRDAgent.GetRecord(BranchCode, Code)

            ErrorStr = ""
            ' If the lookup returns Nothing, the method returns True at once and none of the
            ' account checks run.
            If pChkCode = True Then
                If rsMain Is Nothing Then
                    Return True
                Else
                    ' A row already exists for this branch and code, so the code is taken:
                    ' Msg0431.
                    If rsMain.Rows.Count <> 0 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0431") & "|"
                        Return False
                    End If
                End If
            End If
            If IsChkForCodeOnly = True Then
                Return True
            End If
            If objcls.GetPendingEntriesOfComm(Me.Code, Me.BranchCode) IsNot Nothing Then
            End If

            ' Example: an account with BaseType 1 and AcType 2 passes, while BaseType 1 with
            ' AcType 3 fails with Msg0403. BaseType 2 or 3 passes whatever AcType is.
            If objClsAccounts.GetRecord(AccountCode, Nothing, 0, 0, True, True) Then
                If objClsAccounts.IsValidAccount() Then
                    If objClsAccounts.BaseType = 2 Or objClsAccounts.BaseType = 3 Or (objClsAccounts.BaseType = 1 And objClsAccounts.AcType = 2) Then
                    Else
                        Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0403"), AccountCode) & "|"
                        Return False
                    End If
                Else
                    ' Msg0404 has no "|" of its own and is followed directly by the ErrorStr of
                    ' the account object.
                    Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0404"), AccountCode) & objClsAccounts.ErrorStr
                    Return False
                End If
            Else
                ' A load failure appends two messages, the literal sentence and Msg0405.
                Me.ErrorStr = Me.ErrorStr & " Account Code for Deposit on Daily Deposit is not valid !" & "|"
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0405") & "|"
                Return False
            End If

            ' The collection account accepts only BaseType 2 or 3; the BaseType 1 exception used
            ' for the deposit account does not apply.
            If objClsAccounts.GetRecord(CollectionAccount, Nothing, 0, 0, True, True) Then
                If objClsAccounts.IsValidAccount() Then
                    If objClsAccounts.BaseType = 2 Or objClsAccounts.BaseType = 3 Then
                    Else
                        Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0406"), CollectionAccount) & "|"
                        Return False
                    End If
                Else
                    Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0407"), CollectionAccount) & objClsAccounts.ErrorStr
                    Return False
                End If
            Else
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0408") & "|"
                Return False
            End If

            ' Checked only when set. It must be BaseType 6 with SchemeNature "R" in either case,
            ' and its deposit Status must not be 9.
            If SecurityDepAcno > 0 Then
                If objClsAccounts.GetRecord(SecurityDepAcno, DataTransferFromClass.FromOtherClass, 0, 0, True, True) Then
                    If objClsAccounts.BaseType <> 6 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0409") & "|"
                        Return False
                    End If
                    If objClsAccounts.DepositMaster.SchemeNature.ToUpper <> "R" Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0410") & "|"
                        Return False
                    End If
                    If objClsAccounts.DepositMaster.Status = 9 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0411") & "|"
                        Return False
                    End If
                Else
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0412") & "|"
                    Return False
                End If
            End If



            ' Appending "" lets a Nothing name count as blank.
            If Trim(AgentName & "") = "" Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0413") & "|"
                Return False
            End If

            ' Each earlier failure has already returned, so ErrorStr is still empty when the code
            ' reaches here.
            If ErrorStr = "" Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            objClsAccounts = Nothing
            objRDAgent = Nothing
            objcls = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch, condition and supervisor id to dRDAgent.GetUnAuthorisedList; the default
    ''' condition here is Model, not GreaterOrEqual.
    ''' </summary>
    Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.Model, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objRDAgent As dRDAgent

        Try
            objRDAgent = New dRDAgent

            Return objRDAgent.GetUnAuthorisedList(pBranchCode, pGetCondition, pSpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects one agent record for supervisor pSpr. A pass sets Indicator and
    ''' IsAuthorised to 1. A reject of a state-2 record restores old values from history batch
    ''' pLngHistoryBatchId and returns it to 1, while a reject of a state-0 record sets 9. The
    ''' change is saved directly through dRDAgent, and the correction batch is updated on success.
    ''' </summary>
    Public Function PassReject(ByVal pntPassReject As EnumClass.TransactionPassRejectEnum, ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pSpr As Short, ByVal pLngHistoryBatchId As Integer) As Boolean
        Dim objRDAgent As dRDAgent
        Dim objHistory As dChangeHistory

        Try
            ' InsertUpdateRecord reads this flag to skip change detection. It is cleared at the
            ' end of the method.
            mvarIsForPassReject = True
            objRDAgent = New dRDAgent
            objHistory = New dChangeHistory

            ' GetRecord is called with its default reason, GetForAdd, so no Indicator check
            ' happens on load; the state test comes below.
            If GetRecord(pBranchCode, pAgentCode) Then
                ' The same user cannot both save and pass or reject a record. Example: operator 7
                ' with pSpr 7 gives Msg0414 and False.
                If Operator_Renamed = pSpr Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0414") & "|"
                    PassReject = False
                    Exit Function
                End If
                ' The columns are written directly into rsMain rather than through FillRs, so the
                ' other loaded values are saved unchanged.
                If pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    Me.Supervisor = pSpr
                    rsMain.Rows(0).Item("Supervisor") = pSpr
                    rsMain.Rows(0).Item("Indicator") = 1
                    rsMain.Rows(0).Item("IsAuthorised") = 1
                Else
                    Me.Supervisor = pSpr
                    ' Example: a record corrected after authorisation (Indicator 2) is rejected;
                    ' its fields go back to the history OldValues and Indicator returns to 1. Any
                    ' state other than 0 or 2 is saved as loaded, apart from the Supervisor
                    ' property.
                    If rsMain.Rows(0).Item("Indicator") = 2 Then
                        RestoreOldValuesOnReject(pLngHistoryBatchId, pBranchCode, pAgentCode)
                        ' The batch is updated here and again at the end with the branch code once
                        ' the save succeeds.
                        objHistory.UpdateCorrectionBatch(pLngHistoryBatchId, 0, pSpr, "", False)
                        Me.Indicator = 1
                        rsMain.Rows(0).Item("Indicator") = 1
                    ElseIf rsMain.Rows(0).Item("Indicator") = 0 Then
                        ' A never-passed record that is rejected is marked 9 rather than deleted.
                        rsMain.Rows(0).Item("Indicator") = 9
                    End If
                End If
                PassReject = objRDAgent.InsertUpdateRecord(rsMain)
            Else
                PassReject = False
            End If


            ' The correction batch is only updated once the save has returned True.
            If PassReject Then
                Call objHistory.UpdateCorrectionBatch(pLngHistoryBatchId, pBranchCode, pSpr, "", False)
            End If
            objRDAgent = Nothing
            mvarIsForPassReject = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares the loaded row in rsMain with the current properties and sets bChangesFnd if any
    ''' compared field differs. Indicator, dates, CommSubPatternNo, the lien patterns, operator and
    ''' supervisor are not compared, so editing only those leaves bChangesFnd False.
    ''' </summary>
    Private Function StoreToHistory() As Boolean
        Dim rsTmp As DataTable
        Dim objHistory As bChangeHistory
        Dim objRunNo As bRunningNumbers
        Dim dblAccountCode As Double
        Dim dblCollectionAccount As Double
        Dim dSecurityDepAcno As Double
        Dim dAllowDebit As Decimal
        Dim strLoginID, strLoginPSW, strCommPattern As String
        Dim sTDSApplicable As Short

        Try
            objRunNo = New bRunningNumbers
            bChangesFnd = False

            ' The batch id is drawn once per instance and reused afterwards.
            If iCorrectionBatchID = 0 Then
                iCorrectionBatchID = objRunNo.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            objHistory = New bChangeHistory


            ' rsMain still holds the values read from the database, because FillRs has not run
            ' yet.
            rsTmp = rsMain

            strCommPattern = IIf(IsDBNull(rsTmp.Rows(0).Item("CommPattern")), "", rsTmp.Rows(0).Item("CommPattern"))
            dSecurityDepAcno = IIf(IsDBNull(rsTmp.Rows(0).Item("SecurityDepAcno")), 0, rsTmp.Rows(0).Item("SecurityDepAcno"))
            sTDSApplicable = IIf(IsDBNull(rsTmp.Rows(0).Item("TDSApplicable")), 0, rsTmp.Rows(0).Item("TDSApplicable"))
            dblAccountCode = IIf(IsDBNull(rsTmp.Rows(0).Item("AccountCode")), 0, rsTmp.Rows(0).Item("AccountCode"))
            dblCollectionAccount = IIf(IsDBNull(rsTmp.Rows(0).Item("CollectionAccount")), 0, rsTmp.Rows(0).Item("CollectionAccount"))
            dAllowDebit = IIf(IsDBNull(rsTmp.Rows(0).Item("AllowDebit")), 0, rsTmp.Rows(0).Item("AllowDebit"))
            strLoginID = IIf(IsDBNull(rsTmp.Rows(0).Item("loginid")), "", rsTmp.Rows(0).Item("loginid"))
            strLoginPSW = IIf(IsDBNull(rsTmp.Rows(0).Item("loginpsw")), "", rsTmp.Rows(0).Item("loginpsw"))

            ' The raw column is compared without a DBNull test.
            If rsTmp.Rows(0).Item("Code") <> Code Then
                bChangesFnd = True
            End If
            If rsTmp.Rows(0).Item("AgentName") <> AgentName Then
                bChangesFnd = True
            End If
            If dblAccountCode <> AccountCode Then
                bChangesFnd = True
            End If
            If dblCollectionAccount <> CollectionAccount Then
                bChangesFnd = True
            End If

            If strCommPattern <> CommPattern Then
                bChangesFnd = True
            End If

            If dSecurityDepAcno <> SecurityDepAcno Then
                bChangesFnd = True
            End If

            If sTDSApplicable <> TDSApplicable Then
                bChangesFnd = True
            End If

            If dAllowDebit <> AllowDebit Then
                bChangesFnd = True
            End If

            If strLoginID <> LoginID Then
                bChangesFnd = True
            End If
            ' The stored cipher is compared with the cipher captured at load, not with the plain
            ' LoginPSW.
            If strLoginPSW <> OrigLoginPSWEncrypted Then
                bChangesFnd = True
            End If

            rsTmp = Nothing
            objHistory = Nothing
            objRunNo = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "StoreToHistory", g_modName)
        End Try

    End Function



    ''' <summary>
    ''' Puts back the OldValue of each history row in the batch. FieldCode is matched against the
    ''' column position in rsMain. Example: FieldCode 3 overwrites the fourth column of row 0. A
    ''' FieldCode past the last column matches nothing. The agent code must fit in a Short.
    ''' </summary>
    Public Function RestoreOldValuesOnReject(ByVal lgBatchId As Integer, ByVal lgBranchId As Integer, ByVal lgAgentCode As Short) As Boolean
        Dim objHist As dChangeHistory
        Dim objRDAgent As dRDAgent
        Dim rsHistory As DataTable
        Dim drHistory As DataRow
        Dim i As Short 'incremental variable used for loop

        Try
            objHist = New dChangeHistory
            objRDAgent = New dRDAgent
            rsHistory = objHist.GetListForDailyAgentByBatchId(lgBatchId, lgBranchId, lgAgentCode)
            ' With no loaded row there is nothing to restore and the method falls through without
            ' setting a result.
            If rsMain.Rows.Count <> 0 Then
                If rsHistory.Rows.Count > 0 Then
                    For Each drHistory In rsHistory.Rows
                        ' The inner loop stops only on the column whose position equals FieldCode.
                        For i = 0 To rsMain.Columns.Count - 1 'This loop updates All the old values, if changed in correction
                            If i = drHistory.Item("FieldCode") Then
                                rsMain.Rows(0).Item(i) = drHistory.Item("OldValue")
                                ' The record is saved after each restored field.
                                objRDAgent.InsertUpdateRecord(rsMain)
                            End If
                        Next
                    Next
                End If
                Return True
            End If
            objHist = Nothing
            objRDAgent = Nothing
            rsHistory = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RestoreOldValuesOnReject", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns dRDAgent.GetAutoNo for the branch; what number it gives is decided there.
    ''' </summary>
    Function AutoNo(ByVal branchcode As Integer) As Integer
        Dim objdRDAgent As New dRDAgent
        Try
            Return objdRDAgent.GetAutoNo(branchcode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", g_modName)
        Finally
            objdRDAgent = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the branch table from dRDAgent.GetGridList. Setting the local to Nothing in Finally
    ''' does not affect the table already returned.
    ''' </summary>
    Public Function GetGridList(ByVal branchcode As Integer) As DataTable
        Dim objdGetGridList As dRDAgent
        Dim dtblGetGridList As DataTable
        Try
            objdGetGridList = New dRDAgent
            dtblGetGridList = objdGetGridList.GetGridList(branchcode)
            Return dtblGetGridList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGridList", g_modName)
        Finally
            dtblGetGridList = Nothing
            objdGetGridList = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the name string from dRDAgent.GetOnlyAccName for the account number.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal pAccountNumber As Double) As String
        Dim objdRDAgent As New dRDAgent
        Try
            Dim strGetOnlyAccName As String
            strGetOnlyAccName = objdRDAgent.GetOnlyAccName(pAccountNumber)
            Return strGetOnlyAccName
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", g_modName)
        Finally
            objdRDAgent = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern via dRDAgent.GetOnlyAccNameFD; errors are reported under the label GetOnlyName.
    ''' </summary>
    Public Function GetOnlyAccNameFD(ByVal pAccountNumber As Double) As String
        Dim objdRDAgent As New dRDAgent
        Try
            Dim strGetOnlyAccNameFD As String
            strGetOnlyAccNameFD = objdRDAgent.GetOnlyAccNameFD(pAccountNumber)
            Return strGetOnlyAccNameFD
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", g_modName)
        Finally
            objdRDAgent = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern via dRDAgent.GetOnlyAccNameComm, also reported under GetOnlyName.
    ''' </summary>
    Public Function GetOnlyAccNameComm(ByVal pAccountNumber As Double) As String
        Dim objdRDAgent As New dRDAgent
        Try
            Dim strGetOnlyAccName As String
            strGetOnlyAccName = objdRDAgent.GetOnlyAccNameComm(pAccountNumber)
            Return strGetOnlyAccName
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", g_modName)
        Finally
            objdRDAgent = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and condition to dRDAgent.GetListMergeCodeName and returns its table.
    ''' </summary>
    Public Function GetListMergeCodeName(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.GreaterOrEqual) As DataTable
        Dim objRDAgent As dRDAgent

        Try
            objRDAgent = New dRDAgent

            Return objRDAgent.GetListMergeCodeName(pBranchCode, pGetCondition)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListMergeCodeName", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the dRDAgent.IsLoginIdExists answer for this login id, branch and agent code.
    ''' </summary>
    Public Function IsLoginIdExists(ByVal pBranchCode As Integer, ByVal pAgentCode As Integer, ByVal pLoginId As String) As Boolean
        Dim objRDAgent As dRDAgent

        Try
            objRDAgent = New dRDAgent

            Return objRDAgent.IsLoginIdExists(pBranchCode, pAgentCode, pLoginId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLoginIdExists", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the agent by login id and accepts only if the decrypted stored password, trimmed,
    ''' equals pPassword, trimmed. Example: stored "abc" and supplied " abc " match. An empty stored
    ''' password is refused.
    ''' </summary>
    Public Function GetRecordByLoginId(ByVal pLoginId As String, ByVal pPassword As String) As Boolean
        Dim objRDAgent As dRDAgent
        Try
            ErrorStr = ""
            objRDAgent = New dRDAgent
            ' The lookup uses only the login id; the password is checked after loading.
            rsMain = objRDAgent.GetRecordByLoginId(pLoginId)
            If rsMain.Rows.Count Then
                FillProperties()
                ' ErrorStr is replaced, not appended, here. The properties stay filled from the
                ' found row even though False is returned.
                If Me.LoginPSW.Trim() = "" OrElse Me.LoginPSW.Trim() <> pPassword.Trim() Then
                    Me.ErrorStr = "Invalid Login Password"
                    GetRecordByLoginId = False
                    Exit Function
                End If
                GetRecordByLoginId = True
            Else
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0401") & "|"
                GetRecordByLoginId = False
                Exit Function
            End If
            GetRecordByLoginId = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByLoginId", g_modName)
        Finally
            objRDAgent = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get Agent Code and Agent Name for a user
    ''' </summary>
    Function GetAgentDetail(ByVal pUserId As Integer) As Boolean
        Dim dtUser As New DataTable
        Dim obj As dRDAgent
        Try
            obj = New dRDAgent
            ' Only Code and AgentName are set from the first row; every other property keeps its
            ' value.
            dtUser = obj.GetAgentDetail(pUserId)
            If Not dtUser Is Nothing AndAlso dtUser.Rows.Count > 0 Then
                Me.Code = dtUser.Rows(0).Item("Code")
                Me.AgentName = IIf(IsDBNull(dtUser.Rows(0).Item("AgentName")), "", dtUser.Rows(0).Item("AgentName"))
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentDetail", g_modName)
        Finally
            ' The local table is cleared and disposed after its values have been copied into the
            ' properties.
            If dtUser IsNot Nothing Then dtUser.Rows.Clear()
            If dtUser IsNot Nothing Then dtUser.Dispose()
            dtUser = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get all Agent Name and Code
    ''' </summary>
    Function GetAllAgent() As DataTable
        ' Returns the table from dRDAgent.GetAllAgent; errors are rethrown through LANVOVEXError.
        Dim objRDAgent As dRDAgent
        Try
            objRDAgent = New dRDAgent
            Return objRDAgent.GetAllAgent()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllAgent", g_modName)
        End Try
    End Function

End Class
