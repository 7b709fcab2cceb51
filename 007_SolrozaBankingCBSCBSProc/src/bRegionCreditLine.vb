' Holds one regional credit line record in the working table rsMain, moves its values between that
' table's first row and the public properties, and saves through the dRegionCreditLine data class.
' Each region line draws on a bank credit line. Inserting a record adds its Amount to the bank
' line's ShadowUsedAmt. A supervisor pass moves that amount from ShadowUsedAmt to UsedAmount,
' while a reject only removes it from ShadowUsedAmt. IsValid checks the amount against the bank
' line's free balance. Business-rule failures return False with a message in ErrorString, and
' other exceptions are rethrown through LANVOVEXError.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass


Imports Solroza.Banking.CBS.CBSData

Public Class bRegionCreditLine
    Inherits BusinessCommon

#Region "Variable Declaration Section"

    ''' <summary>
    ''' Passed, together with the method name, to LANVOVEXError in every Catch block of this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRegionCreditLine"

#End Region 'Variable Declaration Section

#Region "Property Variable Section"

    Private mvarBankCrlineNo As Integer
    Private mvarRegionCode As Integer
    Private mvarAmount As Decimal
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarRemarks As String
    Private mvarInsertUpdateIndicator As Short 'Deleted,Updated....
    Private mvarBranchCode As Integer
    Private mvarUsedAmount As Decimal
    Private mvarEntryDatetime As Object
    Private blnAuthorise As Boolean

#End Region 'Property Variable Section

#Region "Enums"
    Enum eLimitAuthoOpt
        eCreditLine = 1
        eGuaranteeLine = 2
    End Enum

    Enum eGuaranteeMode
        eSingle = 1
        eRevolving = 2
    End Enum

#End Region

    Public Property InsertUpdateIndicator() As Short
        Get
            Return mvarInsertUpdateIndicator
        End Get
        Set(ByVal Value As Short)
            mvarInsertUpdateIndicator = Value
        End Set
    End Property

    Public Property BankCrlineNo() As Integer
        Get
            Return mvarBankCrlineNo
        End Get
        Set(ByVal Value As Integer)
            mvarBankCrlineNo = Value
        End Set
    End Property

    Public Property RegionCode() As Integer
        Get
            Return mvarRegionCode
        End Get
        Set(ByVal Value As Integer)
            mvarRegionCode = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Return mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' FillProperties never reads this value, so after a load it keeps whatever the caller last
    ''' set. FillRs always writes it to the row through FormatDateForDB.
    ''' </summary>
    Public Property EntryDatetime() As Object
        Get
            Return mvarEntryDatetime
        End Get
        Set(ByVal Value As Object)
            mvarEntryDatetime = Value
        End Set
    End Property
    Public Property UsedAmount() As Decimal
        Get
            Return mvarUsedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarUsedAmount = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property OperatorID() As Integer
        Get
            Return mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only row 0 of rsMain, so rsMain must already hold at least one row. DBNull becomes 0,
    ''' or an empty string for Remarks, which reverses FillRs's mapping of zero and empty values to
    ''' DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Dim lobjErr As Exception

        Try
            With rsMain
                Me.BankCrlineNo = IIf(IsDBNull(.Rows(0)("BankCrLineNo")), 0, .Rows(0)("BankCrLineNo"))
                Me.RegionCode = IIf(IsDBNull(.Rows(0)("RegionCode")), 0, .Rows(0)("RegionCode"))
                Me.Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
                Me.UsedAmount = IIf(IsDBNull(.Rows(0)("UsedAmount")), 0, .Rows(0)("UsedAmount"))
                Me.Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Me.Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Me.OperatorID = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Me.Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Me.Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
            End With
        Catch exc As Exception
            lobjErr = exc
            Throw LANVOVEXError(lobjErr, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0. A zero key, operator or supervisor and an empty Remarks
    ''' are stored as DBNull, so for those fields 0 means not set and comes back as 0 through
    ''' FillProperties. Amount, UsedAmount, Status and Authorised are written as they are, so 0 is
    ''' stored as a real zero.
    ''' </summary>
    Private Sub FillRs()
        Dim lobjErr As Exception

        Try
            With rsMain
                .Rows(0).Item("RegionCode") = IIf(RegionCode = 0, DBNull.Value, RegionCode)
                .Rows(0).Item("BankCrlineNo") = IIf(Me.BankCrlineNo = 0, DBNull.Value, Me.BankCrlineNo)
                .Rows(0).Item("Amount") = Me.Amount
                .Rows(0).Item("EntryDatetime") = FormatDateForDB(Me.EntryDatetime)
                .Rows(0).Item("UsedAmount") = Me.UsedAmount
                .Rows(0).Item("Status") = Me.Status
                .Rows(0).Item("Authorised") = Me.Authorised
                .Rows(0).Item("Operator") = IIf(Me.OperatorID = 0, DBNull.Value, Me.OperatorID)
                .Rows(0).Item("Supervisor") = IIf(Me.Supervisor = 0, DBNull.Value, Me.Supervisor)
                .Rows(0).Item("Remarks") = IIf(Me.Remarks = "", DBNull.Value, Me.Remarks)
            End With
        Catch exc As Exception
            lobjErr = exc
            Throw LANVOVEXError(lobjErr, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for this line number and region. The properties
    ''' are filled only when a row comes back. With no row the function returns False and leaves the
    ''' properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal lgCustCrLineNo As Integer, _
                              ByVal lgRegionCode As Integer, Optional ByRef intThruCollection As Short = 0) As Boolean
        Dim lobjBR As Solroza.Banking.CBS.CBSData.dRegionCreditLine
        Dim lobjErr As Exception
        Dim strTemp As String = ""

        Try
            lobjBR = New dRegionCreditLine
            rsMain = lobjBR.GetRecord(lgCustCrLineNo, lgRegionCode, strTemp)

            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            Exit Function

        Catch exc As Exception
            lobjErr = exc
            Throw LANVOVEXError(lobjErr, "GetRecord", gModuleName)
        Finally
            lobjBR = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim lobjBase As dRegionCreditLine
        Dim rsRow As DataRow
        Dim lobjErr As Exception

        Try

            lobjBase = New dRegionCreditLine

            ' Cleared on each call, so the messages added below describe only this save.
            ErrorString = ""
            Dim strTemp As Short
            'Note that the first parameter is an enum type       
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0, 0) replaces rsMain with the table the data layer returns, so NewRow
                ' builds a row with that table's columns for FillRs to fill.
                rsMain = New DataTable
                Call GetRecord(0, 0, strTemp)
                rsRow = rsMain.NewRow()
                rsMain.Rows.Add(rsRow)
            ElseIf UpdateMode = DataUpdateEnum.Update Or Not rsMain Is Nothing Then
                rsMain = New DataTable
                If Not GetRecordForUpdate(BankCrlineNo, RegionCode, strTemp) Then
                    ' The save is abandoned and the function returns False when no row exists for
                    ' the current key pair.
                    ErrorString = ErrorString + String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0046"), Me.BankCrlineNo)
                    Exit Function
                End If
            End If
            Call FillRs()
            InsertUpdateRecord = lobjBase.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord = False Then
                'Raise an Error message
                If UpdateMode = DataUpdateEnum.Insert Then
                    ErrorString = ErrorString + String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0047"), Me.BankCrlineNo)
                Else
                    ErrorString = ErrorString + String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0048"), Me.BankCrlineNo)
                End If
                Exit Function
            Else
                ' Reloads the properties from the saved row, so the BankCrlineNo used for the
                ' bank-line update below comes from the row.
                Call FillProperties()

                If UpdateMode = DataUpdateEnum.Insert Then
                    ' A new region line reserves its Amount on the bank line's ShadowUsedAmt, and
                    ' the function returns that step's result. BankCrlineNo is narrowed to Short
                    ' here, so a value above 32767 raises an overflow that the Catch block
                    ' rewraps.
                    InsertUpdateRecord = UpdateBankCreditLine(Me.BankCrlineNo)
                End If
                If UpdateMode = DataUpdateEnum.Update Then
                    ' An update moves Amount from shadow to used only when the caller has set
                    ' pblToUpdateBankCrLine beforehand.
                    If pblToUpdateBankCrLine = True Then
                        InsertUpdateRecord = UpdateBankCrLineForAutho(TransactionPassRejectEnum.Pass)
                    End If
                End If

            End If
            lobjBase = Nothing
            If InsertUpdateRecord = True Then

            End If
            Exit Function

        Catch exc As Exception
            lobjErr = exc
            Throw LANVOVEXError(lobjErr, "InsertUpdateRecord", gModuleName)
        Finally
            ' rsMain is dropped on every exit, including success. FillRs or FillProperties
            ' therefore needs a fresh load before it can be called again.
            rsMain = Nothing
            lobjBase = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Caller-set switch that InsertUpdateRecord reads only in Update mode. Nothing in this class
    ''' resets it.
    ''' </summary>
    Public pblToUpdateBankCrLine As Boolean = False

    ''' <summary>
    ''' Performs the same lookup as GetRecord but leaves the properties untouched. Returns True only
    ''' when a row exists.
    ''' </summary>
    Public Function GetRecordForUpdate(ByVal lgCustCrLineNo As Integer, _
                            ByVal lgRegionCode As Integer, Optional ByRef intThruCollection As Short = 0) As Boolean
        Dim lobjBR As Solroza.Banking.CBS.CBSData.dRegionCreditLine
        Dim lobjErr As Exception
        Dim strTemp As String = ""

        Try
            lobjBR = New dRegionCreditLine
            rsMain = lobjBR.GetRecord(lgCustCrLineNo, lgRegionCode, strTemp)

            If rsMain.Rows.Count <> 0 Then
                GetRecordForUpdate = True
            End If
            Exit Function

        Catch exc As Exception
            lobjErr = exc
            Throw LANVOVEXError(lobjErr, "GetRecordForUpdate", gModuleName)
        Finally
            lobjBR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data class and passes pSpr through unchanged, defaulting to 0.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal lngBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            GetUnAuthorisedList = (New dRegionCreditLine).GetUnAuthorisedList(lngBranchId, pSpr)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks, in order, that the linked bank line exists, that Amount is not zero, and that Amount
    ''' fits within the bank line's free balance. Each failure appends a message ending in "|" and
    ''' stops at the first failing rule.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim lBankLimit As bBankCreditLine
        Dim lCreditAvialable As Decimal
        Try
            IsValid = True
            ErrorString = ""
            lBankLimit = New bBankCreditLine
            If Not lBankLimit.GetRecord(BankCrlineNo) Then
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0049") & "|"
                Return False
            End If
            ' Only an exact zero is rejected at this step.
            If Me.Amount = 0 Then
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0056") & "|"
                Return False
            End If
            ' Free balance is the limit minus both confirmed and pending use. With a limit of
            ' 1000, UsedAmount 300 and ShadowUsedAmt 200, the free balance is 500: an Amount of
            ' 500 passes and 600 fails.
            lCreditAvialable = lBankLimit.Amount - (lBankLimit.UsedAmount + lBankLimit.ShadowUsedAmt)
            If Me.Amount > lCreditAvialable Then
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0057") & "|"
                Return False
            End If

        Catch exc As Exception
            Throw LANVOVEXError(exc, "IsValid", gModuleName)
        Finally
            lBankLimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Supervisor approval. Loads the record, refuses one already at Authorised 0 or one whose
    ''' operator is the approving supervisor, saves it with the supervisor set and Authorised reset,
    ''' then settles the amount on the bank line.
    ''' </summary>
    Public Function PassCrLine(ByVal mCrLineNo As Short, ByVal mRegionCode As Integer, ByVal mSupervisorId As Short) As Boolean
        Dim s As Boolean
        Dim lobjBase As Solroza.Banking.CBS.CBSData.dRegionCreditLine
        Dim lsTemp As Short
        Dim lrsTemp As DataTable
        Try
            If GetRecord(mCrLineNo, mRegionCode, lsTemp) Then

                ' Pass and reject both set Authorised to 0 after acting, so a record already at 0
                ' is refused, and CustMsg0084 shows the last Supervisor.
                If Authorised = 0 Then
                    ErrorString = String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0084"), Supervisor)
                    Exit Function
                Else
                    ' The approving supervisor must differ from the operator who entered the
                    ' record.
                    If OperatorID = mSupervisorId Then
                        ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0085")
                        Exit Function
                    End If
                End If

                If Authorised = 1 Then
                    blnAuthorise = True
                End If

                Supervisor = mSupervisorId
                Authorised = 0
                FillRs()
                lobjBase = New dRegionCreditLine
                ' The region row is saved before the bank line changes, so a failed save leaves
                ' the bank line untouched.
                s = lobjBase.InsertUpdateRecord(rsMain)
                If Not s Then
                    ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0086")
                    rsMain = Nothing
                    lobjBase = Nothing
                    Exit Function
                End If
                ' Moves Amount from the bank line's ShadowUsedAmt to UsedAmount, and the method
                ' returns this step's result.
                PassCrLine = UpdateBankCrLineForAutho(TransactionPassRejectEnum.Pass)
                If PassCrLine = True Then

                Else
                    Return False
                End If
            Else
                ' The record was not found, so the function returns False.
                ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0087")
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "PassCrLine", gModuleName)
        Finally
            lrsTemp = Nothing
            rsMain = Nothing
            lobjBase = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Supervisor rejection. Marks the record with Status 9, resets Authorised, releases the
    ''' pending amount from the bank line and saves the region row.
    ''' </summary>
    Public Function RejectCrLine(ByVal mCrLineNo As Short, ByVal mRegionCode As Integer, ByVal mSupervisorId As Short) As Boolean
        Dim s As Boolean
        Dim lobjBase As Solroza.Banking.CBS.CBSData.dRegionCreditLine
        Dim lobjCustomer As dCustomer
        Dim lrsTemp As DataTable
        Try

            If GetRecord(mCrLineNo, mRegionCode) Then

                If Authorised = 0 Then
                    ErrorString = String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0088"), Supervisor)
                    Exit Function

                End If
                Supervisor = mSupervisorId
                Status = 9
                Authorised = 0
                FillRs()
                lobjBase = New dRegionCreditLine
                ' The bank line's shadow amount is released before the region row is saved. Its
                ' result is replaced on the next line, so only the save decides the return value.
                s = UpdateBankCrLineForAutho(TransactionPassRejectEnum.Reject)
                s = lobjBase.InsertUpdateRecord(rsMain)
                If Not s Then
                    ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0090")
                    rsMain = Nothing
                    lobjBase = Nothing
                    Exit Function
                End If
                Return True
            Else
                ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0087")
                Exit Function
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "RejectCrLine", gModuleName)
        Finally

            lobjCustomer = Nothing

            lrsTemp = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Settles a pending amount on the bank line. With ShadowUsedAmt 200, UsedAmount 300 and Amount
    ''' 150, a pass leaves shadow 50 and used 450, while a reject leaves shadow 50 and used 300.
    ''' </summary>
    Private Function UpdateBankCrLineForAutho(ByVal intPassRej As TransactionPassRejectEnum) As Boolean
        Dim lBankLine As bBankCreditLine
        Try
            lBankLine = New bBankCreditLine
            ' When the bank line is not found the function returns False and leaves ErrorString
            ' unchanged.
            If lBankLine.GetRecord(Me.BankCrlineNo) Then
                lBankLine.ShadowUsedAmt = lBankLine.ShadowUsedAmt - Me.Amount
                If intPassRej = TransactionPassRejectEnum.Pass Then
                    lBankLine.UsedAmount = lBankLine.UsedAmount + Me.Amount
                End If
                If lBankLine.InsertUpdateRecord(DataUpdateEnum.Update) = False Then
                    UpdateBankCrLineForAutho = False
                    ErrorString = "Bank Credit Line Not Updated"
                    Exit Function
                End If
                Return True
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "UpdateBankCrLineForAutho", gModuleName)
        Finally

            lBankLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the data class. The region code is taken as a Short.
    ''' </summary>
    Public Function GetCountryCode(ByVal pRegionCode As Short) As Short
        Try
            GetCountryCode = (New dRegionCreditLine).GetCountryCode(pRegionCode)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetCountryCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Reserves this line's Amount as pending use on the bank line. With ShadowUsedAmt 50 and
    ''' Amount 150, the bank line is saved with 200. When the bank line is not found, the function
    ''' returns False with CustMsg0091.
    ''' </summary>
    Private Function UpdateBankCreditLine(ByVal intBankCrLineNo As Short) As Boolean
        Dim lobjBankCreditLine As bBankCreditLine
        Try
            lobjBankCreditLine = New bBankCreditLine
            If lobjBankCreditLine.GetRecord(intBankCrLineNo) Then
                lobjBankCreditLine.ShadowUsedAmt = lobjBankCreditLine.ShadowUsedAmt + Amount

                UpdateBankCreditLine = lobjBankCreditLine.InsertUpdateRecord(DataUpdateEnum.Update)
            Else
                UpdateBankCreditLine = False
                ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0091")
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "UpdateBankCreditLine", gModuleName)
        Finally
            lobjBankCreditLine = Nothing
        End Try
    End Function


#Region "Variable Declaration"

    Private Const ROWDELIMINATOR As String = "|"
    Private Const COLUMNDELIMINATOR As String = "^"
    ''' <summary>
    ''' Shared working table. GetRecord and GetRecordForUpdate replace it, and FillRs and
    ''' FillProperties work on its row 0. It is set to Nothing when InsertUpdateRecord or PassCrLine
    ''' ends.
    ''' </summary>
    Private rsMain As DataTable
    Private Const g_modName As String = "bRegionCreditLine"
    ''' <summary>
    ''' Holds business-rule messages. IsValid and InsertUpdateRecord clear it and then append to it.
    ''' PassCrLine and RejectCrLine overwrite it.
    ''' </summary>
    Public ErrorString As String


#End Region 'Variable Declaration

#Region "Data Access Code"

#End Region

#Region "Business rule methods"

#End Region
End Class
