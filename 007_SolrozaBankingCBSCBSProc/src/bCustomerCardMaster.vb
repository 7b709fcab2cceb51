' Loads, edits, validates and saves one customer card record, holding its columns as properties
' between a DataTable and the data-layer object dCustomerCardMaster. GetRecord loads rsMain and
' copies row 0 into the properties through FillProperties. InsertUpdateRecord copies the
' properties back through FillRs and hands the table to the data layer. PassReject builds on both:
' it reloads a record, marks it authorised and saves it. IsValid checks the properties before a
' save and appends its messages to ErrorStr.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCustomerCardMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each method name, so a rethrown exception says
    ''' where it came from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerCardMaster"
    Private mvarCustNo As Integer 'local copy
    Private mvarCode As Short 'local copy
    Private mvarBranchCode As Integer  'local copy
    ' Facility nature (Credit Card , Debit Card ,etc.) 
    Private mvarCardNature As Short 'local copy
    ' Corporate Card , Executive Card , Gold , Platinium , Visa , Master , MLC Salary etc 
    Private mvarCardType As Short ' local copy
    ' Credit Card , Debit Card , Cash Card ,  Saving 
    Private mvarBankType As Short ' local copy
    Private mvarCardNumber As String 'local copy
    ''' <summary>
    ''' Held as Object rather than Date so the property can carry DBNull.Value when the column is
    ''' empty; FillProperties puts DBNull.Value here for a null column.
    ''' </summary>
    Private mvarCardIssueDate As Object 'local copy
    Private mvarCardExpiryDate As Object 'local copy
    Private mvarCreditLimit As Decimal 'local copy
    Private mvarCashLimit As Decimal ' local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    ''' <summary>
    ''' Holds validation messages from IsValid, each ending with "|"; IsValid only appends to it and
    ''' never resets it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' The table shared by all load and save methods; FillProperties and FillRs read and write only
    ''' Rows(0), so it must hold at least one row before either is called.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Copies row 0 into the properties, turning database nulls into 0 for numbers, "" for
    ''' CardNumber and DBNull.Value for the two dates. IIf evaluates both branches and converts the
    ''' Object result implicitly, so a value that does not fit the property's type raises an error
    ''' that is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                Me.Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Me.CardNature = IIf(IsDBNull(.Rows(0).Item("CardNature")), 0, .Rows(0).Item("CardNature"))
                Me.CardType = IIf(IsDBNull(.Rows(0).Item("CardType")), 0, .Rows(0).Item("CardType"))
                Me.BankType = IIf(IsDBNull(.Rows(0).Item("BankType")), 0, .Rows(0).Item("BankType"))
                Me.CardNumber = IIf(IsDBNull(.Rows(0).Item("CardNumber")), "", .Rows(0).Item("CardNumber"))
                Me.CardIssueDate = IIf(IsDBNull(.Rows(0).Item("CardIssueDate")), DBNull.Value, .Rows(0).Item("CardIssueDate"))
                Me.CardExpiryDate = IIf(IsDBNull(.Rows(0).Item("CardExpiryDate")), DBNull.Value, .Rows(0).Item("CardExpiryDate"))
                Me.CreditLimit = IIf(IsDBNull(.Rows(0).Item("CreditLimit")), 0, .Rows(0).Item("CreditLimit"))
                Me.CashLimit = IIf(IsDBNull(.Rows(0).Item("CashLimit")), 0, .Rows(0).Item("CashLimit"))
                Me.OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Me.Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Me.Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: a zero key or ID and an empty CardNumber are written as
    ''' DBNull.Value, so BranchCode 0 is stored as null. CreditLimit, CashLimit, Authorised and
    ''' Status are written as they are, so 0 is stored as 0. The Code column is not written here.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("CustNo") = IIf(Me.CustNo = 0, DBNull.Value, Me.CustNo)
                .Rows(0).Item("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
                .Rows(0).Item("CardNature") = IIf(Me.CardNature = 0, DBNull.Value, Me.CardNature)
                .Rows(0).Item("CardType") = IIf(Me.CardType = 0, DBNull.Value, Me.CardType)
                .Rows(0).Item("BankType") = IIf(Me.BankType = 0, DBNull.Value, Me.BankType)
                .Rows(0).Item("CardNumber") = IIf(Me.CardNumber = "", DBNull.Value, Me.CardNumber)
                ' A date that already holds DBNull.Value is not Nothing, so it passes through
                ' unchanged and still stores a null.
                .Rows(0).Item("CardIssueDate") = IIf(IsNothing(Me.CardIssueDate), DBNull.Value, Me.CardIssueDate)
                .Rows(0).Item("CardExpiryDate") = IIf(IsNothing(Me.CardExpiryDate), DBNull.Value, Me.CardExpiryDate)
                .Rows(0).Item("CreditLimit") = Me.CreditLimit
                .Rows(0).Item("CashLimit") = Me.CashLimit
                .Rows(0).Item("Operator") = IIf(Me.OperatorID = 0, DBNull.Value, Me.OperatorID)
                .Rows(0).Item("Supervisor") = IIf(Me.Supervisor = 0, DBNull.Value, Me.Supervisor)
                .Rows(0).Item("Authorised") = Me.Authorised
                .Rows(0).Item("Status") = Me.Status
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns for this customer and code, with "" as
    ''' the third argument. It returns True only when a row came back; on an empty result the
    ''' properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal lgCustNo As Integer, ByVal intCode As Short) As Boolean
        Dim objCustomerCardMaster As dCustomerCardMaster
        Dim blnRecordFound As Boolean
        Try
            objCustomerCardMaster = New dCustomerCardMaster
            rsMain = objCustomerCardMaster.GetRecord(lgCustNo, intCode, "")
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                blnRecordFound = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' Dropping the reference in Finally releases the data object on both the success and
            ' the exception path.
            objCustomerCardMaster = Nothing
        End Try
        Return blnRecordFound
    End Function

    ''' <summary>
    ''' Saves the current properties: Insert appends a new row to rsMain, while Update reuses the
    ''' row 0 loaded earlier. After a successful save, the properties are refreshed from row 0 so
    ''' they reflect what the table now holds.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objCustomerCardMaster As dCustomerCardMaster
        Dim dRow As DataRow
        Dim blnSucceed As Boolean
        Try
            objCustomerCardMaster = New dCustomerCardMaster
            ' Or evaluates both tests. The New DataTable is immediately replaced inside GetRecord
            ' by the data layer's table, which gives NewRow that table's columns.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(CustNo, 0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                dRow = rsMain.NewRow
                rsMain.Rows.Add(dRow)
            End If

            ' Runs for both modes, writing the properties into row 0 before the table is passed to
            ' the data layer.
            FillRs()

            blnSucceed = objCustomerCardMaster.InsertUpdateRecord(rsMain)
            objCustomerCardMaster = Nothing
            If blnSucceed Then
                FillProperties()
            End If

            Return blnSucceed
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objCustomerCardMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and the optional pSpr (0 when omitted) straight to the data layer and
    ''' returns its table unchanged.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objCustomerCardMaster As dCustomerCardMaster
        Try
            objCustomerCardMaster = New dCustomerCardMaster
            Return objCustomerCardMaster.GetListForAuthorisation(lgBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        Finally
            objCustomerCardMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves or rejects one record by reloading it, then saving it as an Update. It returns
    ''' False when no record is found, because the function's default return value is then used.
    ''' </summary>
    Public Function PassReject(ByVal intPassRej As TransactionPassRejectEnum, ByVal lgCustNo As Integer, ByVal intCode As Short, ByVal lgSpr As Integer) As Boolean
        Dim blnSucceed As Boolean
        Try
            If GetRecord(lgCustNo, intCode) Then
                ' Both pass and reject set Authorised to 1 and record lgSpr as Supervisor. Only a
                ' reject also changes Status, setting it to 9; a pass keeps the loaded Status.
                Me.Authorised = 1
                Me.Supervisor = lgSpr
                If intPassRej = TransactionPassRejectEnum.Reject Then
                    Me.Status = 9
                End If
                ' Update mode makes InsertUpdateRecord reuse the rsMain row just loaded by
                ' GetRecord, instead of appending a new one.
                blnSucceed = InsertUpdateRecord(DataUpdateEnum.Update)
                Return blnSucceed
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Runs every check rather than stopping at the first failure, so one call can add several
    ''' messages. For example, CardType 0 with CardNumber "" returns False and appends two messages,
    ''' each followed by "|".
    ''' </summary>
    Public Function IsValid(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objCustomerCardMaster As dCustomerCardMaster
        Try
            objCustomerCardMaster = New dCustomerCardMaster
            IsValid = True

            If Me.CardType = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0040") & "|"
            End If

            If Me.CardNumber = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0041") & "|"
            End If

            If IsDateNull(Me.CardIssueDate) Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0042") & "|"
            End If

            If IsDateNull(Me.CardExpiryDate) Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0043") & "|"
            End If

            ' Compared only when both dates are present, to avoid a duplicate message for a
            ' missing date. An expiry on the same day as the issue date passes; only an earlier
            ' expiry fails.
            If Not IsDateNull(Me.CardIssueDate) AndAlso Not IsDateNull(Me.CardExpiryDate) Then
                If CDate(Me.CardExpiryDate) < CDate(Me.CardIssueDate) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0044") & "|"
                End If
            End If

            ' The duplicate card number lookup runs only for inserts with a non-empty number. An
            ' update can therefore keep its own number without matching itself.
            If UpdateMode = DataUpdateEnum.Insert AndAlso Me.CardNumber <> "" Then
                If objCustomerCardMaster.CheckDuplicateCardNumber(Me.CardNumber) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0045") & "|"
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objCustomerCardMaster = Nothing
        End Try
    End Function
#Region "Class Property Procedures"

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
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

    Public Property CardNature() As Short
        Get
            CardNature = mvarCardNature
        End Get
        Set(ByVal Value As Short)
            mvarCardNature = Value
        End Set
    End Property

    Public Property CardType() As Short
        Get
            CardType = mvarCardType
        End Get
        Set(ByVal Value As Short)
            mvarCardType = Value
        End Set
    End Property

    Public Property BankType() As Short
        Get
            BankType = mvarBankType
        End Get
        Set(ByVal Value As Short)
            mvarBankType = Value
        End Set
    End Property

    ''' <summary>
    ''' Object typed so it can hold either a date or DBNull.Value; IsValid converts it with CDate
    ''' only after IsDateNull has ruled out an empty value.
    ''' </summary>
    Public Property CardIssueDate() As Object
        Get
            CardIssueDate = mvarCardIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarCardIssueDate = Value
        End Set
    End Property

    Public Property CardExpiryDate() As Object
        Get
            CardExpiryDate = mvarCardExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarCardExpiryDate = Value
        End Set
    End Property

    Public Property CreditLimit() As Decimal
        Get
            CreditLimit = mvarCreditLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditLimit = Value
        End Set
    End Property

    Public Property CashLimit() As Decimal
        Get
            CashLimit = mvarCashLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarCashLimit = Value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to the approving ID by PassReject; FillRs stores 0 as a database null.
    ''' </summary>
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs stores this as it is, so 0 is saved rather than written as null; PassReject sets it
    ''' to 1.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property CardNumber() As String
        Get
            CardNumber = mvarCardNumber
        End Get
        Set(ByVal Value As String)
            mvarCardNumber = Value
        End Set
    End Property
#End Region
End Class
