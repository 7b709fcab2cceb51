' Keeps one row of daily deposit control settings in memory and moves it between the data class
' dDailyDepositControl and typed fields. One of the GetRecord methods fills rsMain and copies its
' columns into the fields through FillProperties. Callers then change the properties, and
' InsertUpdateRecord copies them back through FillRs and hands the table to the data class. Update
' mode and PassReject therefore depend on a row having been loaded first, while Insert mode
' fetches a fresh table itself. Authorisation is tracked through Status, Supervisor and
' IsAuthorised, and failed status or validation checks append messages to ErrorStr instead of
' throwing.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bDailyDepositControl
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDailyDepositControl"

    ''' <summary>
    ''' Most of these settings have a column of the same name in rsMain. FillProperties turns a null
    ''' column into 0, and FillRs turns most zero values back into null.
    ''' </summary>
    Private mvarPLCommissionAc As Double
    Private mvarPenaltyOnPremCl As Single
    Private mvarPremPtyRecPLAc As Double
    Private mvarPremPtyStChg As Decimal
    Private mvarDefaultCustType As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Compared against AuthorisedEnum values by the GetRecord methods; PassReject sets it to
    ''' Authorised when a record is passed.
    ''' </summary>
    Private mvarStatus As Byte
    ''' <summary>
    ''' Not loaded by FillProperties and not written by FillRs; only PassReject copies it into the
    ''' row's IsAuthorised column.
    ''' </summary>
    Private mvarIsAuthorised As Byte
    ''' <summary>
    ''' Set only through the CurrencyCode property. FillProperties and FillRs never read or write
    ''' it, and GetRecordByCurrencyCode does not store its argument here.
    ''' </summary>
    Private mvarCurrencyCode As String
    ''' <summary>
    ''' Appended to by the GetRecord methods and IsValid, each message ended by a pipe. It is never
    ''' cleared in this class, so a caller that reuses the instance sees earlier messages too.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Zero means no change-history batch number has been taken yet. Once StoreToHistory assigns
    ''' one, every later call on the same instance reuses it.
    ''' </summary>
    Private iCorrectionBatchID As Integer
    ''' <summary>
    ''' Unlike the other fields, the two margins are written by FillRs as they are, so a zero margin
    ''' is saved as 0 rather than null.
    ''' </summary>
    Private mvarSecurityDepositMargin As Single
    Private mvarTDSMargin As Single
    Private mvarTDSPayableGLAccount As Double
    Private mvarAcType As Short
    Private mvarReverseAgentCommOnPremature As Short
    Private mvarCashWithdrawLimitChecking As Short
    Private mvarPrdInMonth As Short
    Private mvarRevFromAgent As Short
    Private mvarRateForLien As Decimal
    Private mvarSlab1 As Decimal
    Private mvarRate1 As Decimal
    Private mvarrate2 As Decimal
    Private mvarExcessForDailyFreq As Short
    Private mvarExcessForWeeklyFreq As Short

    ''' <summary>
    ''' Holds the table from the most recent load or insert; FillProperties, FillRs,
    ''' InsertUpdateRecord, PassReject and StoreToHistory all work on its first row only.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property PLCommissionAc() As Double
        Get
            PLCommissionAc = mvarPLCommissionAc
        End Get
        Set(ByVal value As Double)
            mvarPLCommissionAc = value
        End Set
    End Property

    Public Property PenaltyOnPremCl() As Single
        Get
            PenaltyOnPremCl = mvarPenaltyOnPremCl
        End Get
        Set(ByVal value As Single)
            mvarPenaltyOnPremCl = value
        End Set
    End Property

    Public Property PremPtyRecPLAc() As Double
        Get
            PremPtyRecPLAc = mvarPremPtyRecPLAc
        End Get
        Set(ByVal value As Double)
            mvarPremPtyRecPLAc = value
        End Set
    End Property

    Public Property PremPtyStChg() As Decimal
        Get
            PremPtyStChg = mvarPremPtyStChg
        End Get
        Set(ByVal value As Decimal)
            mvarPremPtyStChg = value
        End Set
    End Property

    Public Property DefaultCustType() As Short
        Get
            DefaultCustType = mvarDefaultCustType
        End Get
        Set(ByVal value As Short)
            mvarDefaultCustType = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the lower-case "operator" column. FillProperties and FillRs use the backing field
    ''' directly, so they bypass this property.
    ''' </summary>
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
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

    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Byte)
            mvarStatus = value
        End Set
    End Property

    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal value As Byte)
            mvarIsAuthorised = value
        End Set
    End Property

    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal value As Short)
            mvarAcType = value
        End Set
    End Property

    Public Property SecurityDepositMargin() As Single
        Get
            SecurityDepositMargin = mvarSecurityDepositMargin
        End Get
        Set(ByVal value As Single)
            mvarSecurityDepositMargin = value
        End Set
    End Property

    Public Property TDSMargin() As Single
        Get
            TDSMargin = mvarTDSMargin
        End Get
        Set(ByVal value As Single)
            mvarTDSMargin = value
        End Set
    End Property

    Public Property TDSPayableGLAccount() As Double
        Get
            TDSPayableGLAccount = mvarTDSPayableGLAccount
        End Get
        Set(ByVal value As Double)
            mvarTDSPayableGLAccount = value
        End Set
    End Property

    Public Property ReverseAgentCommOnPremature() As Short
        Get
            ReverseAgentCommOnPremature = mvarReverseAgentCommOnPremature
        End Get
        Set(ByVal value As Short)
            mvarReverseAgentCommOnPremature = value
        End Set
    End Property

    Public Property CashWithdrawLimitChecking() As Short
        Get
            CashWithdrawLimitChecking = mvarCashWithdrawLimitChecking
        End Get
        Set(ByVal value As Short)
            mvarCashWithdrawLimitChecking = value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            Dim tempVal As String
            tempVal = mvarCurrencyCode
            CurrencyCode = tempVal
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property PrdInMonth() As Short
        Get
            PrdInMonth = mvarPrdInMonth
        End Get
        Set(ByVal value As Short)
            mvarPrdInMonth = value
        End Set
    End Property

    Public Property RevFromAgent() As Short
        Get
            RevFromAgent = mvarRevFromAgent
        End Get
        Set(ByVal value As Short)
            mvarRevFromAgent = value
        End Set
    End Property

    Public Property RateForLien() As Decimal
        Get
            RateForLien = mvarRateForLien
        End Get
        Set(ByVal value As Decimal)
            mvarRateForLien = value
        End Set
    End Property

    Public Property Slab1() As Decimal
        Get
            Slab1 = mvarSlab1
        End Get
        Set(ByVal value As Decimal)
            mvarSlab1 = value
        End Set
    End Property

    Public Property Rate1() As Decimal
        Get
            Rate1 = mvarRate1
        End Get
        Set(ByVal value As Decimal)
            mvarRate1 = value
        End Set
    End Property

    Public Property rate2() As Decimal
        Get
            rate2 = mvarrate2
        End Get
        Set(ByVal value As Decimal)
            mvarrate2 = value
        End Set
    End Property

    Public Property ExcessForDailyFreq() As Short
        Get
            ExcessForDailyFreq = mvarExcessForDailyFreq
        End Get
        Set(ByVal value As Short)
            mvarExcessForDailyFreq = value
        End Set
    End Property

    Public Property ExcessForWeeklyFreq() As Short
        Get
            ExcessForWeeklyFreq = mvarExcessForWeeklyFreq
        End Get
        Set(ByVal value As Short)
            mvarExcessForWeeklyFreq = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields, replacing each null column with 0; the GetRecord
    ''' methods check that a row exists before calling it. Values arrive as Object and, with Option
    ''' Strict Off, are converted to each field's type on assignment. A value that can't be
    ''' converted or doesn't fit the target type raises an error, which is wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches, so the column is read even when it is null; only
                ' the chosen value is assigned, so the result is unaffected.
                PLCommissionAc = IIf(IsDBNull(.Rows(0)("PLCommissionAc")), 0, .Rows(0)("PLCommissionAc"))
                PenaltyOnPremCl = IIf(IsDBNull(.Rows(0)("PenaltyOnPremCl")), 0, .Rows(0)("PenaltyOnPremCl"))
                PremPtyRecPLAc = IIf(IsDBNull(.Rows(0)("PremPtyRecPLAc")), 0, .Rows(0)("PremPtyRecPLAc"))
                PremPtyStChg = IIf(IsDBNull(.Rows(0)("PremPtyStChg")), 0, .Rows(0)("PremPtyStChg"))

                ' Writes the backing field directly, which has the same effect as setting
                ' OperatorID.
                mvarOperator = IIf(IsDBNull(.Rows(0)("operator")), 0, .Rows(0)("operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("supervisor")), 0, .Rows(0)("supervisor"))
                ' Status is a Byte, so any stored value outside 0 to 255 (for example 300)
                ' overflows here. The error is rethrown through LANVOVEXError.
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                DefaultCustType = IIf(IsDBNull(.Rows(0)("DefaultCustType")), 0, .Rows(0)("DefaultCustType"))

                SecurityDepositMargin = IIf(IsDBNull(.Rows(0)("SecurityDepositMargin")), 0, .Rows(0)("SecurityDepositMargin"))
                TDSMargin = IIf(IsDBNull(.Rows(0)("TDSMargin")), 0, .Rows(0)("TDSMargin"))
                TDSPayableGLAccount = IIf(IsDBNull(.Rows(0)("TDSPayableGLAccount")), 0, .Rows(0)("TDSPayableGLAccount"))
                mvarAcType = IIf(IsDBNull(.Rows(0)("AcType")), 0, .Rows(0)("AcType"))
                mvarReverseAgentCommOnPremature = IIf(IsDBNull(.Rows(0)("ReverseAgentCommOnPremature")), 0, .Rows(0)("ReverseAgentCommOnPremature"))
                mvarCashWithdrawLimitChecking = IIf(IsDBNull(.Rows(0)("CashWithdrawLimitChecking")), 0, .Rows(0)("CashWithdrawLimitChecking"))

                PrdInMonth = IIf(IsDBNull(.Rows(0)("PrdInMonth")), 0, .Rows(0)("PrdInMonth"))
                RevFromAgent = IIf(IsDBNull(.Rows(0)("RevFromAgent")), 0, .Rows(0)("RevFromAgent"))
                RateForLien = IIf(IsDBNull(.Rows(0)("RateForLien")), 0, .Rows(0)("RateForLien"))
                Slab1 = IIf(IsDBNull(.Rows(0)("Slab1")), 0, .Rows(0)("Slab1"))
                Rate1 = IIf(IsDBNull(.Rows(0)("Rate1")), 0, .Rows(0)("Rate1"))
                rate2 = IIf(IsDBNull(.Rows(0)("rate2")), 0, .Rows(0)("rate2"))
                ExcessForDailyFreq = IIf(IsDBNull(.Rows(0)("ExcessForDailyFreq")), 0, .Rows(0)("ExcessForDailyFreq"))
                ExcessForWeeklyFreq = IIf(IsDBNull(.Rows(0)("ExcessForWeeklyFreq")), 0, .Rows(0)("ExcessForWeeklyFreq"))
            End With

        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the fields into row 0 of rsMain, the reverse of FillProperties, storing null in place
    ''' of zero for every column except the two margins. Because FillProperties maps null back to 0,
    ''' a stored zero and a null load identically; for example, PrdInMonth 0 is saved as null and
    ''' loads again as 0. IsAuthorised and a currency code are not written.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("PLCommissionAc") = IIf(PLCommissionAc = 0, DBNull.Value, PLCommissionAc)
                .Rows(0)("PenaltyOnPremCl") = IIf(PenaltyOnPremCl = 0, DBNull.Value, PenaltyOnPremCl)
                .Rows(0)("PremPtyRecPLAc") = IIf(PremPtyRecPLAc = 0, DBNull.Value, PremPtyRecPLAc)
                .Rows(0)("PremPtyStChg") = IIf(PremPtyStChg = 0, DBNull.Value, PremPtyStChg)


                .Rows(0)("operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
                .Rows(0)("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                ' A Status of 0 is saved as null, so a record whose status is zero is stored with
                ' a null status.
                .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0)("DefaultCustType") = IIf(DefaultCustType = 0, DBNull.Value, DefaultCustType)
                ' Margins are written unconditionally, so 0 is saved as 0 and not as null.
                .Rows(0)("SecurityDepositMargin") = mvarSecurityDepositMargin
                .Rows(0)("TDSMargin") = mvarTDSMargin
                .Rows(0)("TDSPayableGLAccount") = IIf(mvarTDSPayableGLAccount = 0, DBNull.Value, mvarTDSPayableGLAccount)

                .Rows(0)("AcType") = IIf(mvarAcType = 0, DBNull.Value, mvarAcType)
                .Rows(0)("ReverseAgentCommOnPremature") = IIf(mvarReverseAgentCommOnPremature = 0, DBNull.Value, mvarReverseAgentCommOnPremature)
                .Rows(0)("CashWithdrawLimitChecking") = IIf(mvarCashWithdrawLimitChecking = 0, DBNull.Value, mvarCashWithdrawLimitChecking)
                .Rows(0)("PrdInMonth") = IIf(mvarPrdInMonth = 0, DBNull.Value, mvarPrdInMonth)
                .Rows(0)("RevFromAgent") = IIf(mvarRevFromAgent = 0, DBNull.Value, mvarRevFromAgent)
                .Rows(0)("RateForLien") = IIf(mvarRateForLien = 0, DBNull.Value, mvarRateForLien)
                .Rows(0)("Slab1") = IIf(mvarSlab1 = 0, DBNull.Value, mvarSlab1)
                .Rows(0)("Rate1") = IIf(mvarRate1 = 0, DBNull.Value, mvarRate1)
                .Rows(0)("rate2") = IIf(mvarrate2 = 0, DBNull.Value, mvarrate2)
                .Rows(0)("ExcessForDailyFreq") = IIf(mvarExcessForDailyFreq = 0, DBNull.Value, mvarExcessForDailyFreq)
                .Rows(0)("ExcessForWeeklyFreq") = IIf(mvarExcessForWeeklyFreq = 0, DBNull.Value, mvarExcessForWeeklyFreq)
            End With

        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillRs", g_modName)
        End Try

    End Sub

    Private Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Loads the control row matching GetCondition into rsMain, passing dt through to the data
    ''' class. It fills the properties, then applies the status check chosen by PGetRecReason. If no
    ''' row matches, it returns False and leaves the properties at their previous values. If a
    ''' status check fails, it also returns False, but the properties already hold the loaded row.
    ''' </summary>
    Public Function GetRecord(ByVal GetCondition As GetRecordConditionEnum, Optional ByVal PGetRecReason As GetRecordReasonEnum = GetRecordReasonEnum.GetRecord_Other, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim DATA As New dDailyDepositControl
        Try
            '---Creates instance of the this class Type variable

            DATA = New dDailyDepositControl
            ' PGetRecReason is not passed on; the reason is applied only by the Select Case below.
            rsMain = DATA.GetRecord(GetCondition, , dt)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            ' Set before the status checks so that only a failing check turns the result back to
            ' False.
            GetRecord = True

            ' With reason CalledForApprove and a loaded Status of Authorised, Msg0415 is appended
            ' and False returned; with Status UnAuthorised the call returns True. The default
            ' reason GetRecord_Other matches no case, so no status check is made.
            Select Case PGetRecReason
                Case GetRecordReasonEnum.GetRecord_CalledByUpdate
                    '---Check whether record is authorized or not
                    '---If it is not authorized then throw an error
                    If Status = AuthorisedEnum.UnAuthorised Then
                        'this is the case when the record is being approved for theh first time
                    End If
                Case GetRecordReasonEnum.GetRecord_CalledForApprove, GetRecordReasonEnum.GetRecord_CalledForReject
                    '---Check whether record is already authorized or not
                    '---If it is authorized then do not allow pass reject operation
                    If Status <> AuthorisedEnum.UnAuthorised Then
                        ' ErrorStr is appended to, not reset, so repeated failures accumulate one
                        ' Msg0415 each.
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0415") & "|"
                        GetRecord = False
                        Exit Function
                    End If
                ' Check and edit require the status to be exactly Authorised; any other value,
                ' including 0 read from a null column, fails with Msg0415.
                Case GetRecordReasonEnum.GetRecord_CalledForAuthorisedCheck, GetRecordReasonEnum.GetRecord_CalledForAuthorisedEdit
                    If Status <> AuthorisedEnum.Authorised Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0415") & "|"
                        GetRecord = False
                        Exit Function
                    End If
            End Select
            DATA = Nothing

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same flow as GetRecord, but the data class selects the row by currency code.
    ''' pCurrencyCode is used only for the lookup; CurrencyCode is not set from it.
    ''' </summary>
    Public Function GetRecordByCurrencyCode(ByVal pCurrencyCode As String, ByVal GetCondition As GetRecordConditionEnum, Optional ByVal PGetRecReason As GetRecordReasonEnum = GetRecordReasonEnum.GetRecord_Other, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim DATA As dDailyDepositControl
        Try
            '---Creates instance of the data class Type variable

            DATA = New dDailyDepositControl

            rsMain = DATA.GetRecordByCurrencyCode(pCurrencyCode, GetCondition, , dt)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            GetRecordByCurrencyCode = True

            Select Case PGetRecReason
                Case GetRecordReasonEnum.GetRecord_CalledByUpdate
                    '---Check whether record is authorized or not
                    '---If it is not authorized then throw an error
                    If Status = AuthorisedEnum.UnAuthorised Then
                        'this is the case when the record is being approved for theh first time
                    End If
                Case GetRecordReasonEnum.GetRecord_CalledForApprove, GetRecordReasonEnum.GetRecord_CalledForReject
                    '---Check whether record is already authorized or not
                    '---If it is authorized then do not allow pass reject operation
                    If Status <> AuthorisedEnum.UnAuthorised Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0415") & "|"
                        GetRecordByCurrencyCode = False
                        Exit Function
                    End If
                Case GetRecordReasonEnum.GetRecord_CalledForAuthorisedCheck, GetRecordReasonEnum.GetRecord_CalledForAuthorisedEdit
                    If Status <> AuthorisedEnum.Authorised Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0415") & "|"
                        GetRecordByCurrencyCode = False
                        Exit Function
                    End If

            End Select
            DATA = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordByCurrencyCode", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same flow as GetRecord, with the data class selecting the row by account type;
    ''' the fields, AcType included, are filled from the returned row.
    ''' </summary>
    Public Function GetRecordByAccountType(ByVal pAcType As Short, ByVal GetCondition As GetRecordConditionEnum, Optional ByVal PGetRecReason As GetRecordReasonEnum = GetRecordReasonEnum.GetRecord_Other, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim DATA As New dDailyDepositControl
        Try
            '---Creates instance of the data class Type variable

            DATA = New dDailyDepositControl
            rsMain = DATA.GetRecordByAccountType(pAcType, GetCondition, , dt)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            GetRecordByAccountType = True

            Select Case PGetRecReason
                Case GetRecordReasonEnum.GetRecord_CalledByUpdate
                    '---Check whether record is authorized or not
                    '---If it is not authorized then throw an error
                    If Status = AuthorisedEnum.UnAuthorised Then
                        'this is the case when the record is being approved for theh first time
                    End If
                Case GetRecordReasonEnum.GetRecord_CalledForApprove, GetRecordReasonEnum.GetRecord_CalledForReject
                    '---Check whether record is already authorized or not
                    '---If it is authorized then do not allow pass reject operation
                    If Status <> AuthorisedEnum.UnAuthorised Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0415") & "|"
                        GetRecordByAccountType = False
                        Exit Function
                    End If
                Case GetRecordReasonEnum.GetRecord_CalledForAuthorisedCheck, GetRecordReasonEnum.GetRecord_CalledForAuthorisedEdit
                    If Status <> AuthorisedEnum.Authorised Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0415") & "|"
                        GetRecordByAccountType = False
                        Exit Function
                    End If

            End Select
            DATA = Nothing

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordByAccountType", g_modName)
        End Try


    End Function

    ''' <summary>
    ''' Saves the in-memory values through the data class. Insert mode fetches a new table and
    ''' appends a blank row. Any other mode reuses the row loaded by an earlier successful GetRecord
    ''' call; without one, Rows(0) fails and the error is rethrown. The data class's Boolean result
    ''' is returned unchanged, and UpdateMode is never changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim DATA As New dDailyDepositControl
        Dim rsNew As DataRow

        Try
            '---Creates instance of the data class Type variable

            DATA = New dDailyDepositControl
            With rsMain
                If UpdateMode = DataUpdateEnum.Insert Then
                    '---Get empty recordset for adding records
                    rsMain = New DataTable
                    ' This call is used only to obtain a table with the control table's columns,
                    ' so that NewRow builds a row of the right shape.
                    rsMain = DATA.GetRecordByAccountType(0, 0)
                    rsNew = rsMain.NewRow
                    rsMain.Rows.Add(rsNew)
                Else
                    ' rsNew only refers to the row; FillRs writes through rsMain.Rows(0) directly.
                    rsNew = rsMain.Rows(0)
                End If

                '---Set default values if required
                FillRs()
                ' FillRs must run first so that the table handed to the data class carries the
                ' current property values.
                InsertUpdateRecord = DATA.InsertUpdateRecord(rsMain)
                '---Needs to save the data at last because this do the work of Function
                '---InsertUpdateRecord
                DATA = Nothing

            End With

            If InsertUpdateRecord Then
                'all changes have been successfully done in the Data table

            End If

            Return InsertUpdateRecord
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Checks each configured ledger account through bAccounts, treating an account number of 0 as
    ''' not configured and skipping it. An account that bAccounts.GetRecord cannot load is still
    ''' accepted when the object reports BaseType 1 and AcType 2. It stops at the first failure, so
    ''' at most one message is added per call.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objAccounts As New bAccounts

        Try
            '---Default value of the IsValid message
            IsValid = True

            '---Creates instance of the this class Type variable
            objAccounts = New bAccounts

            '---All mandatory conditions are to be checked

            If PLCommissionAc <> 0 Then
                ' A nonzero account that loads passes. If it fails to load, it passes only when
                ' BaseType is 1 and AcType is 2; otherwise Msg0416 is appended and False returned.
                If objAccounts.GetRecord(PLCommissionAc) Then
                Else
                    If objAccounts.BaseType = 1 And objAccounts.AcType = 2 Then
                        'do nothing
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0416") & "|"
                        IsValid = False
                        Exit Function
                    End If
                End If
            End If

            ' The penalty receivable account is checked only when a premature-closure penalty is
            ' set. A nonzero penalty with PremPtyRecPLAc 0 passes without a lookup.
            If PenaltyOnPremCl <> 0 Then
                If PremPtyRecPLAc = 0 Then
                    'do nothing
                ElseIf objAccounts.GetRecord(PremPtyRecPLAc) Then

                    'do nothing

                Else
                    ' Uses the same fallback as the commission account check; a failure here adds
                    ' Msg0417.
                    If objAccounts.BaseType = 1 And objAccounts.AcType = 2 Then
                        'do nothing
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0417") & "|"
                        IsValid = False
                        Exit Function
                    End If
                End If
            End If

            objAccounts = Nothing
            '---If above code reaches here then control returns true since default value is set to true
            Return IsValid
        Catch excp As Exception
            Throw LANVOVEXError(excp, "IsValid", g_modName)
        End Try


    End Function

    ''' <summary>
    ''' Returns the data class's table as it is; neither rsMain nor the properties change.
    ''' </summary>
    Public Function GetList() As DataTable
        Try

            Dim DATA As New dDailyDepositControl
            DATA = New dDailyDepositControl
            GetList = DATA.GetList()
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the data class's list of unauthorised records straight through; rsMain and the
    ''' properties are untouched.
    ''' </summary>
    Public Function GetUnAuthorisedList() As DataTable
        Try

            Dim DATA As New dDailyDepositControl
            DATA = New dDailyDepositControl
            GetUnAuthorisedList = DATA.GetUnAuthorisedList()
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetUnAuthorisedList", g_modName)
        End Try


    End Function

    ''' <summary>
    ''' Approves or rejects the pending control record on behalf of supervisor pSpr, then saves it
    ''' through InsertUpdateRecord in Update mode. Pass sets Status to Authorised and IsAuthorised
    ''' to 1. Reject records the supervisor and sets IsAuthorised to 0 but leaves Status as loaded.
    ''' When no unauthorised record is found, it returns False without saving.
    ''' </summary>
    Public Function PassReject(ByVal pntPassReject As TransactionPassRejectEnum, ByVal pSpr As Short) As Boolean
        Try
            ' Only a pending record (status null or 0) is loaded, so an authorised one is not
            ' passed or rejected again.
            If GetRecord(GetRecordConditionEnum.Only_UnAuthorised) Then
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    Supervisor = pSpr
                    IsAuthorised = 1
                    Status = AuthorisedEnum.Authorised
                    ' Written straight to the row because FillRs has no IsAuthorised column; on
                    ' reject the row keeps the IsAuthorised value it was loaded with.
                    rsMain.Rows(0)("IsAuthorised") = IsAuthorised
                Else
                    Supervisor = pSpr
                    IsAuthorised = 0
                End If
                ' Update mode needs a loaded row, and the GetRecord call above has just provided
                ' it.
                PassReject = InsertUpdateRecord(DataUpdateEnum.Update)
            Else
                ' No pending record was found, so nothing is saved and the instance is marked not
                ' authorised.
                IsAuthorised = 0
                PassReject = False
                Exit Function
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "PassReject", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Adds one change-history entry through bChangeHistory for each of the four commission and
    ''' penalty settings whose value in rsMain differs from the current property. The row must still
    ''' hold the old values when this runs, so it has to come before FillRs overwrites them. All
    ''' entries made by one instance share a single batch number.
    ''' </summary>
    Private Function StoreToHistory() As Boolean
        Try
            Dim objChangeHistory As New bChangeHistory
            Dim objRunningNo As bRunningNumbers
            objRunningNo = New bRunningNumbers
            If objRunningNo Is Nothing Then objRunningNo = New bRunningNumbers
            ' A batch number is drawn from bRunningNumbers only while the field is 0; after that,
            ' the same number is reused.
            If iCorrectionBatchID = 0 Then
                iCorrectionBatchID = objRunningNo.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            objChangeHistory = New bChangeHistory
            Dim presentDate As Date
            presentDate = FetchWorkingDate(9999)

            With rsMain
                ' If the row holds 1001 and PLCommissionAc is now 2002, one entry is added with
                ' the table and column names, the old value and caption, the new value and
                ' caption, the working date, the operator and the supervisor. Equal values add
                ' nothing.
                If .Rows(0)("PLCommissionAc") <> PLCommissionAc Then
                    objChangeHistory.AddChanges(9999, iCorrectionBatchID, "DailyDepositControl", "PLCommissionAc", .Rows(0)("PLCommissionAc"), "Old PL Commission A/c: " & .Rows(0)("PLCommissionAc"), PLCommissionAc, "New PL Commission A/c: " & PLCommissionAc, 0, 0, presentDate, mvarOperator, Supervisor, 0, 0, Nothing, 1, 0)
                End If
                If .Rows(0)("PenaltyOnPremCl") <> PenaltyOnPremCl Then
                    objChangeHistory.AddChanges(9999, iCorrectionBatchID, "DailyDepositControl", "PenaltyOnPremCl", .Rows(0)("PenaltyOnPremCl"), "Old Penalty On Premature Closure: " & .Rows(0)("PenaltyOnPremCl"), PenaltyOnPremCl, "New Penalty On Premature Closure: " & PenaltyOnPremCl, 0, 0, presentDate, mvarOperator, Supervisor, 0, 0, Nothing, 1, 0)
                End If
                If .Rows(0)("PremPtyRecPLAc") <> PremPtyRecPLAc Then
                    objChangeHistory.AddChanges(9999, iCorrectionBatchID, "DailyDepositControl", "PremPtyRecPLAc", .Rows(0)("PremPtyRecPLAc"), "Old Premature Penalty Rec. A/c: " & .Rows(0)("PremPtyRecPLAc"), PremPtyRecPLAc, "New Premature Penalty Rec. A/c: " & PremPtyRecPLAc, 0, 0, presentDate, mvarOperator, Supervisor, 0, 0, Nothing, 1, 0)
                End If
                If .Rows(0)("PremPtyStChg") <> PremPtyStChg Then
                    objChangeHistory.AddChanges(9999, iCorrectionBatchID, "DailyDepositControl", "PremPtyStChg", .Rows(0)("PremPtyStChg"), "Old Premature Penalty Stationary Chg. : " & .Rows(0)("PremPtyStChg"), PremPtyStChg, "New Premature Penalty Stationary Chg. :" & PremPtyStChg, 0, 0, presentDate, mvarOperator, Supervisor, 0, 0, Nothing, 1, 0)
                End If

            End With

        Catch excp As Exception
            Throw LANVOVEXError(excp, "StoreToHistory", g_modName)
        End Try

    End Function

End Class
