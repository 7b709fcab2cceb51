' Keeps one customer credit line, drawn from a bank credit line, in step with two other stores:
' the bank line's used and shadow amounts, and the customer's funded and non-funded capital. Reads
' go through a dCustomerCreditLine data object into rsMain. FillProperties copies row 0 of rsMain
' into the fields and FillRs copies the fields back, so FillRs needs rsMain already loaded with
' the table's columns and a row. The usual flow is to set the properties, call IsValid, then
' InsertUpdateRecord. On insert, that save reserves Amount in the bank line's ShadowUsedAmt;
' PassCrLine later moves it into UsedAmount and RejectCrLine releases it. ErrorString carries the
' reason a call failed back to the caller, and the remaining public functions hand their queries
' straight to the data object.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Business object for one customer credit line, held as a single row in rsMain. GetRecord loads it
''' into the properties and FillRs writes them back. IsValid checks them against the linked bank
''' credit line. PassCrLine and RejectCrLine authorise or reject it, keeping the bank line's used
''' amounts and the customer's capital in step.
''' </summary>
Public Class bCustomerCreditLine
    Inherits BusinessCommon

    ''' <summary>
    ''' When set, a ModifyRecord save also moves Amount from the bank line's ShadowUsedAmt to its
    ''' UsedAmount, as authorisation does.
    ''' </summary>
    Public pblToUpdateBankCrLine As Boolean = False
    ''' <summary>
    ''' Every Catch in the class passes the caught exception, its own method name and this module
    ''' name to LANVOVEXError, then throws what that call returns.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerCreditLine"
    Private mvarCrLineNo As Int32
    Private mvarCustNo As Int32
    Private mvarBankCrLineNo As Int32
    ''' <summary>
    ''' Purpose, Industry and Scheme each have three From/To slots. IsValid checks each customer
    ''' slot whose From is above 0 against the bank line's three slots of the same kind. FillRs
    ''' stores any bound of 0 as null, and FillProperties reads a null back as 0.
    ''' </summary>
    Private mvarPurpose1From As Int16
    Private mvarPurpose1To As Int16
    Private mvarPurpose2From As Int16
    Private mvarPurpose2To As Int16
    Private mvarPurpose3From As Int16
    Private mvarPurpose3To As Int16
    Private mvarIndustry1From As Int16
    Private mvarIndustry1To As Int16
    Private mvarIndustry2From As Int16
    Private mvarIndustry2To As Int16
    Private mvarIndustry3From As Int16
    Private mvarIndustry3To As Int16
    Private mvarScheme1From As Int16
    Private mvarScheme1To As Int16
    Private mvarScheme2From As Int16
    Private mvarScheme2To As Int16
    Private mvarScheme3From As Int16
    Private mvarScheme3To As Int16
    ''' <summary>
    ''' Funded amount. IsValid limits it by the bank line's remaining funded headroom. After a
    ''' successful insert it is added to the bank line's ShadowUsedAmt and to the customer's
    ''' FundedCapital, and PassCrLine or RejectCrLine later takes the same value back off the
    ''' shadow.
    ''' </summary>
    Private mvarAmount As Decimal
    ''' <summary>
    ''' Dates are Object so they can hold DBNull.Value for "not set"; CDate is applied only after
    ''' IsDateNull has ruled that out.
    ''' </summary>
    Private mvarStartDate As Object
    Private mvarEndDate As Object
    ''' <summary>
    ''' Loaded from the row and written back as read. No method in this class changes the line's own
    ''' UsedAmount; only the bank line's UsedAmount is updated.
    ''' </summary>
    Private mvarUsedAmount As Decimal
    Private mvarCreateDate As Object
    Private mvarLastModifiedDate As Object
    ''' <summary>
    ''' RejectCrLine sets this to 9. Every other path writes back the value loaded from the row or
    ''' set by the caller.
    ''' </summary>
    Private mvarStatus As Int16
    ''' <summary>
    ''' PassCrLine and RejectCrLine refuse a line whose Authorised is 0 and set it to 0 when done; a
    ''' value of 1 also makes PassCrLine check the customer again.
    ''' </summary>
    Private mvarAuthorised As Int16
    ''' <summary>
    ''' Loaded from the Operator column. PassCrLine compares it with the supervisor id it is given
    ''' and refuses when the two are equal.
    ''' </summary>
    Private mvarOperator As Int32
    ''' <summary>
    ''' PassCrLine and RejectCrLine overwrite this with the caller's supervisor id before saving.
    ''' When either method refuses a line with Authorised = 0, it formats its message with the value
    ''' loaded from the row.
    ''' </summary>
    Private mvarSupervisor As Int32
    Private mvarRemarks As String
    Private mvarInsertUpdateIndicator As Int16
    Private mvarBranchCode As Int32
    ''' <summary>
    ''' Non-fund amount. IsValid checks it against the bank line's NonFundAmount less
    ''' UsedNonFundAmt. After a successful insert it is added at once to the bank line's
    ''' UsedNonFundAmt and to the customer's NonFundedCapital. Neither PassCrLine nor RejectCrLine
    ''' changes the bank line's non-fund figures.
    ''' </summary>
    Private mvarNonFundAmount As Decimal
    Private mvarUsedNonFundAmt As Decimal
    ''' <summary>
    ''' Values stored as they stand in the GuaranteeMode column. No logic in this class branches on
    ''' them.
    ''' </summary>
    Public Enum eGuaranteeMode
        eSingle = 1
        eRevolving = 2
    End Enum
    Private mvarGuaranteeMode As eGuaranteeMode
    ''' <summary>
    ''' The line's own shadow figure is only loaded and saved here. The shadow that
    ''' InsertUpdateRecord, PassCrLine and RejectCrLine adjust is the one on the bank credit line.
    ''' </summary>
    Private mvarShadowUsedAmt As Decimal
    ''' <summary>
    ''' Set in PassCrLine when Authorised is 1. IsValidCustomer then does not request the
    ''' new-credit-line check.
    ''' </summary>
    Private blnAuthorise As Boolean

    'Currency of Bank credit line accessed
    Public BankCreditLineCurrency As String

    Private Const ROWDELIMINATOR As String = "|"
    Private Const COLUMNDELIMINATOR As String = "^"
    ''' <summary>
    ''' Working table for the current row. GetRecord or GetRecordForUpdate replaces it, FillRs
    ''' writes into its row 0, and the data object saves the whole table. InsertUpdateRecord and
    ''' PassCrLine set it to Nothing on every exit, and RejectCrLine does so when its final save
    ''' fails. Each save cycle must therefore load the row again before FillRs runs.
    ''' </summary>
    Private rsMain As DataTable
    Private Const g_modName As String = "bCustomerCreditLine"
    ''' <summary>
    ''' IsValid appends messages each ending in "|"; most other methods overwrite it with a single
    ''' message.
    ''' </summary>
    Public ErrorString As String

    ''' <summary>
    ''' Passed through to GetUnAuthorisedList to choose between credit lines and guarantee lines.
    ''' </summary>
    Public Enum eLimitAuthoOpt
        eCreditLine = 1
        eGuaranteeLine = 2
    End Enum


    ''' <summary>
    ''' A value of 0 makes IsValidCustomer request the customer's new-credit-line check, except
    ''' while authorising.
    ''' </summary>
    Public Property InsertUpdateIndicator() As Int16
        Get
            InsertUpdateIndicator = mvarInsertUpdateIndicator
        End Get
        Set(ByVal pInsertUpdateIndicator As Int16)
            mvarInsertUpdateIndicator = pInsertUpdateIndicator
        End Set
    End Property

    ''' <summary>
    ''' With CustNo, this is the key that InsertUpdateRecord passes to GetRecordForUpdate in update
    ''' mode. It is also the number formatted into InsertUpdateRecord's failure messages.
    ''' </summary>
    Public Property CrLineNo() As Integer
        Get
            CrLineNo = mvarCrLineNo
        End Get
        Set(ByVal pCrLineNo As Integer)
            mvarCrLineNo = pCrLineNo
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
    ''' Customer whose capital columns the insert and reject paths adjust, and whom IsValid and
    ''' PassCrLine check through IsValidCustomer.
    ''' </summary>
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal pCustNo As Integer)
            mvarCustNo = pCustNo
        End Set
    End Property
    ''' <summary>
    ''' Number of the bank credit line this line draws on. GetRecord's currency lookup, IsValid and
    ''' every bank-line update fetch the bank line by this value. The insert path passes it to Int16
    ''' parameters, while UpdateBankCrLineForAutho uses it at full Integer width.
    ''' </summary>
    Public Property BankCrLineNo() As Integer
        Get
            BankCrLineNo = mvarBankCrLineNo
        End Get
        Set(ByVal pBankCrLineNo As Integer)
            mvarBankCrLineNo = pBankCrLineNo
        End Set
    End Property
    Public Property Purpose1From() As Short
        Get
            Purpose1From = mvarPurpose1From
        End Get
        Set(ByVal pPurpose1From As Short)
            mvarPurpose1From = pPurpose1From
        End Set
    End Property
    Public Property Purpose1To() As Short
        Get
            Purpose1To = mvarPurpose1To
        End Get
        Set(ByVal pPurpose1To As Short)
            mvarPurpose1To = pPurpose1To
        End Set
    End Property
    Public Property Purpose2From() As Short
        Get
            Purpose2From = mvarPurpose2From
        End Get
        Set(ByVal pPurpose2From As Short)
            mvarPurpose2From = pPurpose2From
        End Set
    End Property
    Public Property Purpose2To() As Short
        Get
            Purpose2To = mvarPurpose2To
        End Get
        Set(ByVal pPurpose2To As Short)
            mvarPurpose2To = pPurpose2To
        End Set
    End Property
    Public Property Purpose3From() As Short
        Get
            Purpose3From = mvarPurpose3From
        End Get
        Set(ByVal pPurpose3From As Short)
            mvarPurpose3From = pPurpose3From
        End Set
    End Property
    Public Property Purpose3To() As Short
        Get
            Purpose3To = mvarPurpose3To
        End Get
        Set(ByVal pPurpose3To As Short)
            mvarPurpose3To = pPurpose3To
        End Set
    End Property
    Public Property Industry1From() As Short
        Get
            Industry1From = mvarIndustry1From
        End Get
        Set(ByVal pIndustry1From As Short)
            mvarIndustry1From = pIndustry1From
        End Set
    End Property
    Public Property Industry1To() As Short
        Get
            Industry1To = mvarIndustry1To
        End Get
        Set(ByVal pIndustry1To As Short)
            mvarIndustry1To = pIndustry1To
        End Set
    End Property
    Public Property Industry2From() As Short
        Get
            Industry2From = mvarIndustry2From
        End Get
        Set(ByVal pIndustry2From As Short)
            mvarIndustry2From = pIndustry2From
        End Set
    End Property
    Public Property Industry2To() As Short
        Get
            Industry2To = mvarIndustry2To
        End Get
        Set(ByVal pIndustry2To As Short)
            mvarIndustry2To = pIndustry2To
        End Set
    End Property
    Public Property Industry3From() As Short
        Get
            Industry3From = mvarIndustry3From
        End Get
        Set(ByVal pIndustry3From As Short)
            mvarIndustry3From = pIndustry3From
        End Set
    End Property
    Public Property Industry3To() As Short
        Get
            Industry3To = mvarIndustry3To
        End Get
        Set(ByVal pIndustry3To As Short)
            mvarIndustry3To = pIndustry3To
        End Set
    End Property
    Public Property Scheme1From() As Short
        Get
            Scheme1From = mvarScheme1From
        End Get
        Set(ByVal pScheme1From As Short)
            mvarScheme1From = pScheme1From
        End Set
    End Property
    Public Property Scheme1To() As Short
        Get
            Scheme1To = mvarScheme1To
        End Get
        Set(ByVal pScheme1To As Short)
            mvarScheme1To = pScheme1To
        End Set
    End Property
    Public Property Scheme2From() As Short
        Get
            Scheme2From = mvarScheme2From
        End Get
        Set(ByVal pScheme2From As Short)
            mvarScheme2From = pScheme2From
        End Set
    End Property
    Public Property Scheme2To() As Short
        Get
            Scheme2To = mvarScheme2To
        End Get
        Set(ByVal pScheme2To As Short)
            mvarScheme2To = pScheme2To
        End Set
    End Property
    Public Property Scheme3From() As Short
        Get
            Scheme3From = mvarScheme3From
        End Get
        Set(ByVal pScheme3From As Short)
            mvarScheme3From = pScheme3From
        End Set
    End Property
    Public Property Scheme3To() As Short
        Get
            Scheme3To = mvarScheme3To
        End Get
        Set(ByVal pScheme3To As Short)
            mvarScheme3To = pScheme3To
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal pAmount As Decimal)
            mvarAmount = pAmount
        End Set
    End Property
    ''' <summary>
    ''' Holds a date or DBNull.Value. IsValid checks it with IsDateNull before applying CDate, and
    ''' FillRs passes it through FormatDateForDB as it stands.
    ''' </summary>
    Public Property Startdate() As Object
        Get
            Startdate = mvarStartDate
        End Get
        Set(ByVal pStartdate As Object)
            mvarStartDate = pStartdate
        End Set
    End Property

    Public Property EndDate() As Object
        Get
            EndDate = mvarEndDate
        End Get
        Set(ByVal pEndDate As Object)
            mvarEndDate = pEndDate
        End Set
    End Property
    Public Property UsedAmount() As Decimal
        Get
            UsedAmount = mvarUsedAmount
        End Get
        Set(ByVal pUsedAmount As Decimal)
            mvarUsedAmount = pUsedAmount
        End Set
    End Property
    Public Property CreateDate() As Object
        Get
            CreateDate = mvarCreateDate
        End Get
        Set(ByVal pCreateDate As Object)
            mvarCreateDate = pCreateDate
        End Set
    End Property
    Public Property LastModifiedDate() As Object
        Get
            LastModifiedDate = mvarLastModifiedDate
        End Get
        Set(ByVal pLastModifiedDate As Object)
            mvarLastModifiedDate = pLastModifiedDate
        End Set
    End Property
    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal pStatus As Int16)
            mvarStatus = pStatus
        End Set
    End Property
    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal pAuthorised As Int16)
            mvarAuthorised = pAuthorised
        End Set
    End Property
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal pOperator As Integer)
            mvarOperator = pOperator
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal pSupervisor As Integer)
            mvarSupervisor = pSupervisor
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal pRemarks As String)
            mvarRemarks = pRemarks
        End Set
    End Property
    ''' <summary>
    ''' No access modifier is given, and a property in a VB class then defaults to Public, so this
    ''' one is as visible as the others.
    ''' </summary>
    Property NonFundAmount() As Decimal
        Get
            NonFundAmount = mvarNonFundAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarNonFundAmount = Value
        End Set
    End Property
    Public Property UsedNonFundAmt() As Decimal
        Get
            UsedNonFundAmt = mvarUsedNonFundAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarUsedNonFundAmt = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the eGuaranteeMode field. A value outside the enum, such as 0 loaded from a null
    ''' column, is held and written back without complaint.
    ''' </summary>
    Public Property GuaranteeMode() As eGuaranteeMode
        Get
            GuaranteeMode = mvarGuaranteeMode
        End Get
        Set(ByVal Value As eGuaranteeMode)
            mvarGuaranteeMode = Value
        End Set
    End Property

    Property ShadowUsedAmt() As Decimal
        Get
            ShadowUsedAmt = mvarShadowUsedAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowUsedAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. A null number becomes 0, a null date
    ''' DBNull.Value and a null Remarks "". rsMain must hold at least one row, or reading Rows(0)
    ''' throws.
    ''' </summary>
    Private Sub FillProperties()
        ' Each assignment below goes from Object to the property's type under late-bound
        ' conversion. A stored value that does not fit, such as a number above 32,767 in a Short
        ' range column, throws, and the Catch rethrows it.
        Try
            With rsMain
                ' IIf evaluates both branches before choosing, so the column is read twice whether
                ' it is null or not. Both reads are of the same cell, so the result does not
                ' change.
                Me.CrLineNo = IIf(IsDBNull(.Rows(0).Item("CrLineNo")), 0, .Rows(0).Item("CrLineNo"))
                Me.CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Me.BankCrLineNo = IIf(IsDBNull(.Rows(0).Item("BankCrLineNo")), 0, .Rows(0).Item("BankCrLineNo"))
                Me.Purpose1From = IIf(IsDBNull(.Rows(0).Item("Purpose1From")), 0, .Rows(0).Item("Purpose1From"))
                Me.Purpose1To = IIf(IsDBNull(.Rows(0).Item("Purpose1To")), 0, .Rows(0).Item("Purpose1To"))
                Me.Purpose2From = IIf(IsDBNull(.Rows(0).Item("Purpose2From")), 0, .Rows(0).Item("Purpose2From"))
                Me.Purpose2To = IIf(IsDBNull(.Rows(0).Item("Purpose2To")), 0, .Rows(0).Item("Purpose2To"))
                Me.Purpose3From = IIf(IsDBNull(.Rows(0).Item("Purpose3From")), 0, .Rows(0).Item("Purpose3From"))
                Me.Purpose3To = IIf(IsDBNull(.Rows(0).Item("Purpose3To")), 0, .Rows(0).Item("Purpose3To"))
                Me.Industry1From = IIf(IsDBNull(.Rows(0).Item("Industry1From")), 0, .Rows(0).Item("Industry1From"))
                Me.Industry1To = IIf(IsDBNull(.Rows(0).Item("Industry1To")), 0, .Rows(0).Item("Industry1To"))
                Me.Industry2From = IIf(IsDBNull(.Rows(0).Item("Industry2From")), 0, .Rows(0).Item("Industry2From"))
                Me.Industry2To = IIf(IsDBNull(.Rows(0).Item("Industry2To")), 0, .Rows(0).Item("Industry2To"))
                Me.Industry3From = IIf(IsDBNull(.Rows(0).Item("Industry3From")), 0, .Rows(0).Item("Industry3From"))
                Me.Industry3To = IIf(IsDBNull(.Rows(0).Item("Industry3To")), 0, .Rows(0).Item("Industry3To"))
                Me.Scheme1From = IIf(IsDBNull(.Rows(0).Item("Scheme1From")), 0, .Rows(0).Item("Scheme1From"))
                Me.Scheme1To = IIf(IsDBNull(.Rows(0).Item("Scheme1To")), 0, .Rows(0).Item("Scheme1To"))
                Me.Scheme2From = IIf(IsDBNull(.Rows(0).Item("Scheme2From")), 0, .Rows(0).Item("Scheme2From"))
                Me.Scheme2To = IIf(IsDBNull(.Rows(0).Item("Scheme2To")), 0, .Rows(0).Item("Scheme2To"))
                Me.Scheme3From = IIf(IsDBNull(.Rows(0).Item("Scheme3From")), 0, .Rows(0).Item("Scheme3From"))
                Me.Scheme3To = IIf(IsDBNull(.Rows(0).Item("Scheme3To")), 0, .Rows(0).Item("Scheme3To"))
                Me.Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                ' Dates stay DBNull rather than a default date, so IsValid can tell through
                ' IsDateNull that one was never set.
                Me.Startdate = IIf(IsDBNull(.Rows(0).Item("StartDate")), DBNull.Value, .Rows(0).Item("StartDate"))
                Me.EndDate = IIf(IsDBNull(.Rows(0).Item("EndDate")), DBNull.Value, .Rows(0).Item("EndDate"))
                Me.UsedAmount = IIf(IsDBNull(.Rows(0).Item("UsedAmount")), 0, .Rows(0).Item("UsedAmount"))
                Me.CreateDate = IIf(IsDBNull(.Rows(0).Item("CreateDate")), DBNull.Value, .Rows(0).Item("CreateDate"))
                Me.LastModifiedDate = IIf(IsDBNull(.Rows(0).Item("LastModifiedDate")), DBNull.Value, .Rows(0).Item("LastModifiedDate"))
                Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Me.Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                ' The database column is named Operator, while the property that receives it is
                ' OperatorID.
                Me.OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Me.Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Me.Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                Me.NonFundAmount = IIf(IsDBNull(.Rows(0).Item("NonFundAmount")), 0, .Rows(0).Item("NonFundAmount"))
                Me.UsedNonFundAmt = IIf(IsDBNull(.Rows(0).Item("UsedNonFundAmt")), 0, .Rows(0).Item("UsedNonFundAmt"))
                ' A null GuaranteeMode loads as 0, a value matching neither eGuaranteeMode member.
                Me.GuaranteeMode = IIf(IsDBNull(.Rows(0).Item("GuaranteeMode")), 0, .Rows(0).Item("GuaranteeMode"))
                Me.ShadowUsedAmt = IIf(IsDBNull(.Rows(0).Item("ShadowUsedAmt")), 0, .Rows(0).Item("ShadowUsedAmt"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0 of rsMain. Key and range fields holding 0 are stored
    ''' as null, and FillProperties turns null back into 0, so for these fields 0 and null mean the
    ''' same. Amounts, Status and Authorised are stored as they are, zero included. CrLineNo is not
    ''' written, so the row keeps the key it was read with.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Row 0 must already exist. InsertUpdateRecord adds a blank row on insert, and on
                ' other paths GetRecord or GetRecordForUpdate must have found one, or this line
                ' throws and the Catch rethrows.
                .Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
                .Rows(0).Item("BankCrLineNo") = IIf(BankCrLineNo = 0, DBNull.Value, BankCrLineNo)
                .Rows(0).Item("Purpose1From") = IIf(Purpose1From = 0, DBNull.Value, Purpose1From)
                .Rows(0).Item("Purpose1To") = IIf(Purpose1To = 0, DBNull.Value, Purpose1To)
                .Rows(0).Item("Purpose2From") = IIf(Purpose2From = 0, DBNull.Value, Purpose2From)
                .Rows(0).Item("Purpose2To") = IIf(Purpose2To = 0, DBNull.Value, Purpose2To)
                .Rows(0).Item("Purpose3From") = IIf(Purpose3From = 0, DBNull.Value, Purpose3From)
                .Rows(0).Item("Purpose3To") = IIf(Purpose3To = 0, DBNull.Value, Purpose3To)
                .Rows(0).Item("Industry1From") = IIf(Industry1From = 0, DBNull.Value, Industry1From)
                .Rows(0).Item("Industry1To") = IIf(Industry1To = 0, DBNull.Value, Industry1To)
                .Rows(0).Item("Industry2From") = IIf(Industry2From = 0, DBNull.Value, Industry2From)
                .Rows(0).Item("Industry2To") = IIf(Industry2To = 0, DBNull.Value, Industry2To)
                .Rows(0).Item("Industry3From") = IIf(Industry3From = 0, DBNull.Value, Industry3From)
                .Rows(0).Item("Industry3To") = IIf(Industry3To = 0, DBNull.Value, Industry3To)
                .Rows(0).Item("Scheme1From") = IIf(Scheme1From = 0, DBNull.Value, Scheme1From)
                .Rows(0).Item("Scheme1To") = IIf(Scheme1To = 0, DBNull.Value, Scheme1To)
                .Rows(0).Item("Scheme2From") = IIf(Scheme2From = 0, DBNull.Value, Scheme2From)
                .Rows(0).Item("Scheme2To") = IIf(Scheme2To = 0, DBNull.Value, Scheme2To)
                .Rows(0).Item("Scheme3From") = IIf(Scheme3From = 0, DBNull.Value, Scheme3From)
                .Rows(0).Item("Scheme3To") = IIf(Scheme3To = 0, DBNull.Value, Scheme3To)
                .Rows(0).Item("Amount") = Amount
                ' FormatDateForDB receives the Object as held, DBNull.Value included, and whatever
                ' it returns is what the column stores.
                .Rows(0).Item("StartDate") = FormatDateForDB(Startdate)
                .Rows(0).Item("EndDate") = FormatDateForDB(EndDate)
                .Rows(0).Item("UsedAmount") = UsedAmount
                .Rows(0).Item("CreateDate") = FormatDateForDB(CreateDate)
                .Rows(0).Item("LastModifiedDate") = FormatDateForDB(LastModifiedDate)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                ' An empty Remarks is stored as null and reads back as "".
                .Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("NonFundAmount") = NonFundAmount
                .Rows(0).Item("UsedNonFundAmt") = UsedNonFundAmt
                ' The enum is written as held, so a mode loaded as 0 from a null column goes back
                ' as 0, not as null. This differs from the key and range fields above.
                .Rows(0).Item("GuaranteeMode") = GuaranteeMode
                .Rows(0).Item("ShadowUsedAmt") = ShadowUsedAmt
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Passes the query to the data object and returns its table unchanged. Within this method, the
    ''' CustNo parameter hides the property of the same name.
    ''' </summary>
    Public Function GetAvailableData(ByVal CustNo As Integer, ByVal workingdate As Date, ByVal Type As Integer) As DataTable
        Try
            Dim lobjDCust As New dCustomerCreditLine
            GetAvailableData = lobjDCust.GetAvailableData(CustNo, workingdate, Type)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableData", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns False and leaves the properties unchanged when no row matches. On a hit,
    ''' BankCreditLineCurrency is taken from the linked bank line; if that line is missing, the
    ''' currency keeps its earlier value.
    ''' </summary>
    Public Function GetRecord(ByVal lgCustCrLineNo As Integer, ByVal lgCustNo As Integer, Optional ByRef intThruCollection As Int16 = 0) As Boolean
        Dim lobjBankCrLine As bBankCreditLine
        Dim lobjDCustCrLine As dCustomerCreditLine
        Try
            lobjDCustCrLine = New dCustomerCreditLine
            ' The row is looked up by both the line number and the customer number; an empty
            ' string fills the data object's third argument.
            rsMain = lobjDCustCrLine.GetRecord(lgCustCrLineNo, lgCustNo, "")

            If rsMain.Rows.Count = 0 Then

            Else
                ' The properties must be filled before the bank lookup below, because
                ' mvarBankCrLineNo only holds this line's bank number once the row has been copied
                ' in.
                FillProperties()
                GetRecord = True
                'Get Bank Credit Line Curecny code
                lobjBankCrLine = New bBankCreditLine
                ' A failed bank lookup does not change the result: GetRecord still returns True
                ' once the customer line row itself was found.
                If lobjBankCrLine.GetRecord(mvarBankCrLineNo) Then
                    BankCreditLineCurrency = lobjBankCrLine.CurrencyCode
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lobjDCustCrLine = Nothing
            lobjBankCrLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the object's properties and returns whether the save succeeded. On a failure to find
    ''' or save the row, it returns False with ErrorString set. On insert, success also triggers
    ''' four follow-on updates, which run in order whatever each one returns; the function then
    ''' returns the result of the last of them, UpdateCustomerNonFundedCapital. UpdateMode is
    ''' declared ByRef, but the method only reads it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lobjDCustCrLine As dCustomerCreditLine
        Dim lRow As DataRow
        Try
            lobjDCustCrLine = New dCustomerCreditLine
            ErrorString = ""
            ' GetRecord(0, 0) gives rsMain the table's columns, which FillRs needs because it
            ' addresses them by name. A blank row is then added for it to fill.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Called with 0 and 0 only to obtain the columns. When no row matches, the
                ' properties are left as the caller set them. GetRecord itself replaces rsMain, so
                ' the New DataTable on the line above does not survive.
                GetRecord(0, 0)
                lRow = rsMain.NewRow
                rsMain.Rows.Add(lRow)
            ElseIf UpdateMode = DataUpdateEnum.Update Or Not rsMain Is Nothing Then
                rsMain = New DataTable
                ' The lookup is keyed by the current CrLineNo and CustNo properties, so both must
                ' be set before an update is saved.
                If Not GetRecordForUpdate(CrLineNo, CustNo) Then
                    ' ErrorString was cleared at the start of this method, so it now holds only
                    ' this message, formatted with the line number.
                    ErrorString = ErrorString & String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0046"), CrLineNo)
                    Exit Function
                End If
            End If
            ' On both paths rsMain now holds exactly one row for FillRs to overwrite: the blank
            ' row on insert, or the stored row otherwise.
            FillRs()

            ' The data object receives the whole table. Its Boolean result decides whether the
            ' follow-on updates below run at all.
            InsertUpdateRecord = lobjDCustCrLine.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord = False Then
                If UpdateMode = DataUpdateEnum.Insert Then
                    ErrorString = ErrorString & String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0047"), CrLineNo)
                Else
                    ErrorString = ErrorString & String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0048"), CrLineNo)
                End If
            Else
                ' Properties are reloaded from the saved row before the follow-on updates read
                ' Amount, NonFundAmount and BankCrLineNo.
                FillProperties()

                ' A new line reserves its funded Amount in the bank line's ShadowUsedAmt until it
                ' is authorised, while NonFundAmount goes straight into UsedNonFundAmt. The
                ' customer's FundedCapital and NonFundedCapital rise by the same amounts. Example:
                ' shadow 100 plus a new Amount of 200 gives 300.
                If UpdateMode = DataUpdateEnum.Insert Then
                    ' The bank line is given by BankCrLineNo as reloaded from the saved row. Each
                    ' call's result overwrites the one before, so a failure in an earlier step is
                    ' not what the caller sees unless the last step also fails.
                    InsertUpdateRecord = UpdateBankCreditLine(BankCrLineNo)
                    InsertUpdateRecord = UpdateCustomerFundedCapital()

                    InsertUpdateRecord = UpdateBankNonFundingAmt(BankCrLineNo)
                    InsertUpdateRecord = UpdateCustomerNonFundedCapital()
                End If
                ' With the flag set, a modified line moves Amount from shadow to used on the bank
                ' line, the same step PassCrLine takes.
                If UpdateMode = DataUpdateEnum.Update And pblToUpdateBankCrLine Then
                    ' This result replaces the True from the row save, so an update returns False
                    ' when the bank line cannot be found or its save fails.
                    InsertUpdateRecord = UpdateBankCrLineForAutho(TransactionPassRejectEnum.Pass)
                End If
            End If
            lobjDCustCrLine = Nothing
            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ' rsMain is dropped whatever the outcome, so the next save or authorisation reads the
            ' row again.
            rsMain = Nothing
            lobjDCustCrLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the customer number through with empty strings for the data object's other two
    ''' arguments, and returns its table unchanged.
    ''' </summary>
    Public Function GetListByCustNo(ByVal lngCustNo As Integer) As DataTable
        Dim lobjDCust As dCustomerCreditLine
        Try
            lobjDCust = New dCustomerCreditLine
            GetListByCustNo = lobjDCust.GetListByCustNo(lngCustNo, "", "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName)
        Finally
            lobjDCust = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row into rsMain only. Unlike GetRecord it leaves the properties alone, so values
    ''' already set on the object survive until FillRs. Returns False when no row matches.
    ''' </summary>
    Public Function GetRecordForUpdate(ByVal lgCustCrLineNo As Integer, ByVal lgCustNo As Integer, Optional ByRef intThruCollection As Int16 = 0) As Boolean
        Dim lobjDCustCrLine As dCustomerCreditLine
        Try
            lobjDCustCrLine = New dCustomerCreditLine
            ' rsMain is replaced even when no row matches, so any row loaded earlier is gone
            ' whatever the result.
            rsMain = lobjDCustCrLine.GetRecord(lgCustCrLineNo, lgCustNo, "")

            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            GetRecordForUpdate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForUpdate", gModuleName)
        Finally
            lobjDCustCrLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Hands the branch, the line-or-guarantee option and the optional pSpr to the data object and
    ''' returns its table unchanged. pSpr defaults to 0.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal lngBranchId As Int32, ByVal pAuthoOpt As eLimitAuthoOpt, Optional ByVal pSpr As Int32 = 0) As DataTable
        Try
            Dim lobjDCust As New dCustomerCreditLine
            GetUnAuthorisedList = lobjDCust.GetUnAuthorisedList(lngBranchId, pAuthoOpt, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks this line against its bank credit line. These failures end the check at once: a
    ''' missing bank line, an invalid customer, a zero total amount, or too little funded or
    ''' non-fund headroom. Date and range failures are collected instead, each message ending in
    ''' "|", so one call can report several.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim lobjBankCreditLine As bBankCreditLine
        Dim lblnRetval As Boolean
        Dim lblnOK As Boolean
        Try
            ' lblnOK tracks failures within one range slot and is reset before each slot.
            ' lblnRetval gathers failures across the whole check and becomes the result.
            lblnOK = True
            lblnRetval = True
            ErrorString = ""

            ' Every date, amount and range below is compared with this bank line, loaded by
            ' BankCrLineNo.
            lobjBankCreditLine = New bBankCreditLine
            ' Without the bank line there are no dates, amounts or ranges to check against, so
            ' validation stops here.
            If Not lobjBankCreditLine.GetRecord(Me.BankCrLineNo) Then
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0049") & "|"
                lblnRetval = False
                Exit Function
            End If
            ' On failure IsValidCustomer replaces ErrorString with the customer object's message.
            If Not IsValidCustomer(Me.CustNo) Then
                lblnRetval = False
                Exit Function
            End If
            ' The start date must lie within the bank line's start and end dates, both ends
            ' inclusive.
            If IsDateNull(Startdate) Then
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0050") & "|"
                lblnRetval = False
            Else
                ' CDate on the bank line's dates throws if they hold DBNull or text that is not a
                ' date, and the Catch rethrows. The checks therefore need the bank line's dates to
                ' be set.
                If CDate(Startdate) < CDate(lobjBankCreditLine.Startdate) Then
                    ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0051") & "|"
                    lblnRetval = False
                End If
                ' Both start-date tests can fail together only if the bank line's end date lies
                ' before its start date. Otherwise at most one of the two messages is added.
                If CDate(Startdate) > CDate(lobjBankCreditLine.EndDate) Then
                    ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0052") & "|"
                    lblnRetval = False
                End If
            End If

            ' The end date is held to the same inclusive window as the start date.
            If IsDateNull(EndDate) Then
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0053") & "|"
                lblnRetval = False
            Else
                ' Example: with a bank window of 1 January to 31 December, an end date of 31
                ' December passes, while 1 January of the next year adds this message.
                If CDate(EndDate) > CDate(lobjBankCreditLine.EndDate) Then
                    ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0054") & "|"
                    lblnRetval = False
                End If
                If CDate(EndDate) < CDate(lobjBankCreditLine.Startdate) Then
                    ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0055") & "|"
                    lblnRetval = False
                End If
            End If
            ' At least one of the funded and non-fund amounts must be non-zero; either may be zero
            ' on its own. This failure ends validation before any range is checked.
            If CDec(Me.Amount) = 0 And Me.NonFundAmount = 0 Then
                ' Any date messages gathered above stay in ErrorString ahead of this one when the
                ' function exits here.
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0056") & "|"
                lblnRetval = False
                Exit Function
            End If

            ' Funded headroom is the bank Amount less both UsedAmount and ShadowUsedAmt, so lines
            ' saved but not yet authorised already count against it. Example: 1,000,000 − (600,000
            ' + 150,000) = 250,000; a request of exactly 250,000 passes, 250,001 fails and
            ' validation stops here.
            If CDec(Me.Amount) > (lobjBankCreditLine.Amount - (lobjBankCreditLine.UsedAmount + lobjBankCreditLine.ShadowUsedAmt)) Then
                ' A zero Amount fails this test only if the bank line is already over-committed,
                ' that is, if the bank Amount is below UsedAmount plus ShadowUsedAmt.
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0057") & "|"
                lblnRetval = False
                Exit Function
            End If
            ' Non-fund headroom subtracts only UsedNonFundAmt. A new line's NonFundAmount is added
            ' straight to UsedNonFundAmt when saved, with no shadow stage. Example: 400,000 −
            ' 350,000 leaves 50,000 available.
            If CDec(Me.NonFundAmount) > (lobjBankCreditLine.NonFundAmount - lobjBankCreditLine.UsedNonFundAmt) Then
                ' As with the funded test, a zero NonFundAmount fails here only when
                ' UsedNonFundAmt already exceeds the bank line's NonFundAmount.
                ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0058") & "|"
                lblnRetval = False
                Exit Function
            End If
            'Purpose1
            With lobjBankCreditLine
                ' A customer slot whose From is 0 counts as unused and is not checked.
                If Me.Purpose1From > 0 Then
                    ' The From is outside every bank range when it is below all three bank From
                    ' values. A bank slot left at 0 stops this test from firing for any positive
                    ' From, since no positive value is below 0.
                    If Me.Purpose1From < .Purpose1From And Me.Purpose1From < .Purpose2From And Me.Purpose1From < .Purpose3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0059") & "|"
                    Else
                        'Check overlap
                        If (Me.Purpose1From >= .Purpose1From And Me.Purpose1From <= .Purpose1To) And _
                        Me.Purpose1To > .Purpose1To Then
                            ' A From inside a bank range with a To past that range's end crosses
                            ' its boundary. Example: against bank 5–20, a customer range of 10–25
                            ' fails here while 10–20 passes.
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0059") & "|"
                        End If
                        ' The same boundary test is repeated for bank ranges 2 and 3. A From lying
                        ' inside more than one bank range therefore adds one message for each
                        ' range whose end the To passes.
                        If (Me.Purpose1From >= .Purpose2From And Me.Purpose1From <= .Purpose2To) And _
                        Me.Purpose1To > .Purpose2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0059") & "|"
                        End If
                        If (Me.Purpose1From >= .Purpose3From And Me.Purpose1From <= .Purpose3To) And _
                        Me.Purpose1To > .Purpose3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0059") & "|"
                        End If

                        ' Runs only when no test above has failed for this slot, and only when the
                        ' From lies above bank range 1. A bank range with both bounds 0 counts as
                        ' not set.
                        If lblnOK Then
                            If Me.Purpose1From > .Purpose1To Then
                                ' Bank range 2 is empty here, so a From above range 1 but below
                                ' range 3's From falls in the gap between them. Example: bank 1–10
                                ' and 30–40 with range 2 unset; a customer From of 15 fails here.
                                If .Purpose2From = 0 And .Purpose2To = 0 Then
                                    If Me.Purpose1From < .Purpose3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0059") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    ' Bank range 3 is empty here, so a From above range 2's end
                                    ' has no range left to fall in. Example: bank 1–10 and 20–30
                                    ' with range 3 unset; a From of 35 fails here.
                                    If Me.Purpose1From > .Purpose2To Then
                                        If .Purpose3From = 0 And .Purpose3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0059") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    ' A From above range 1 but below range 2's From sits in the
                                    ' gap between them. Example: bank 1–10 and 20–30; a From of 15
                                    ' fails here.
                                    If Me.Purpose1From < .Purpose2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0059") & "|"
                                    End If
                                    If lblnOK Then
                                        ' The From is finally compared with range 3's From.
                                        ' Example: bank 1–10, 20–30 and 50–60; a From of 40 fails
                                        ' here, while 55 passes.
                                        If Me.Purpose1From < .Purpose3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0059") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Purpose2
            lblnOK = True
            ' lblnOK was reset just above so that a failure in one slot does not skip the next
            ' slot's tests; lblnRetval still carries every failure to the result.
            With lobjBankCreditLine
                ' Second purpose slot: the same outside-all and overlap tests as the first, with
                ' their own message codes.
                If Me.Purpose2From > 0 Then
                    If Me.Purpose2From < .Purpose1From And Me.Purpose2From < .Purpose2From And Me.Purpose2From < .Purpose3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0060") & "|"
                    Else
                        'Check overlap
                        If (Me.Purpose2From >= .Purpose1From And Me.Purpose2From <= .Purpose1To) And _
                        Me.Purpose2To > .Purpose1To Then
                            ' Overlap failures in this slot use a different message code from the
                            ' outside-all failure above.
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0061") & "|"
                        End If
                        If (Me.Purpose2From >= .Purpose2From And Me.Purpose2From <= .Purpose2To) And _
                        Me.Purpose2To > .Purpose2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0061") & "|"
                        End If
                        If (Me.Purpose2From >= .Purpose3From And Me.Purpose2From <= .Purpose3To) And _
                        Me.Purpose2To > .Purpose3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0061") & "|"
                        End If

                        If lblnOK Then
                            If Me.Purpose1From > .Purpose1To Then
                                If .Purpose2From = 0 And .Purpose2To = 0 Then
                                    If Me.Purpose1From < .Purpose3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0062") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Purpose1From > .Purpose2To Then
                                        If .Purpose3From = 0 And .Purpose3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0062") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Purpose1From < .Purpose2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0062") & "|"
                                    End If
                                    If lblnOK Then
                                        If Me.Purpose1From < .Purpose3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0062") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Purpose3
            lblnOK = True
            With lobjBankCreditLine
                If Me.Purpose3From > 0 Then
                    ' Third purpose slot. It runs the same outside-all and overlap tests against
                    ' the bank's three purpose ranges, with its own message codes for each.
                    If Me.Purpose3From < .Purpose1From And Me.Purpose3From < .Purpose2From And Me.Purpose3From < .Purpose3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0063") & "|"
                    Else
                        'Check overlap
                        If (Me.Purpose3From >= .Purpose1From And Me.Purpose3From <= .Purpose1To) And _
                        Me.Purpose3To > .Purpose1To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0064") & "|"
                        End If
                        If (Me.Purpose3From >= .Purpose2From And Me.Purpose3From <= .Purpose2To) And _
                        Me.Purpose3To > .Purpose2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0064") & "|"
                        End If
                        If (Me.Purpose3From >= .Purpose3From And Me.Purpose3From <= .Purpose3To) And _
                        Me.Purpose3To > .Purpose3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0064") & "|"
                        End If

                        If lblnOK Then
                            If Me.Purpose1From > .Purpose1To Then
                                If .Purpose2From = 0 And .Purpose2To = 0 Then
                                    If Me.Purpose1From < .Purpose3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0065") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Purpose1From > .Purpose2To Then
                                        If .Purpose3From = 0 And .Purpose3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0065") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Purpose1From < .Purpose2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0065") & "|"
                                    End If
                                    If lblnOK Then
                                        If Me.Purpose1From < .Purpose3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0065") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Scheme1
            lblnOK = True
            With lobjBankCreditLine
                ' Scheme slots follow the same pattern as the purpose slots, tested against the
                ' bank's Scheme bounds.
                If Me.Scheme1From > 0 Then
                    If Me.Scheme1From < .Scheme1From And Me.Scheme1From < .Scheme2From And Me.Scheme1From < .Scheme3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0065") & "|"
                    Else
                        'Check overlap
                        If (Me.Scheme1From >= .Scheme1From And Me.Scheme1From <= .Scheme1To) And _
                        Me.Scheme1To > .Scheme1To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0067") & "|"
                        End If
                        If (Me.Scheme1From >= .Scheme2From And Me.Scheme1From <= .Scheme2To) And _
                        Me.Scheme1To > .Scheme2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0067") & "|"
                        End If
                        If (Me.Scheme1From >= .Scheme3From And Me.Scheme1From <= .Scheme3To) And _
                        Me.Scheme1To > .Scheme3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0067") & "|"
                        End If

                        If lblnOK Then
                            If Me.Scheme1From > .Scheme1To Then
                                If .Scheme2From = 0 And .Scheme2To = 0 Then
                                    If Me.Scheme1From < .Scheme3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0068") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Scheme1From > .Scheme2To Then
                                        If .Scheme3From = 0 And .Scheme3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0068") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Scheme1From < .Scheme2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0068") & "|"
                                    End If
                                    If lblnOK Then
                                        If Me.Scheme1From < .Scheme3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0068") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Scheme2
            lblnOK = True
            With lobjBankCreditLine
                ' Second scheme slot. It runs the same outside-all and overlap tests against the
                ' bank's three scheme ranges.
                If Me.Scheme2From > 0 Then
                    If Me.Scheme2From < .Scheme1From And Me.Scheme2From < .Scheme2From And Me.Scheme2From < .Scheme3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0069") & "|"
                    Else
                        'Check overlap
                        If (Me.Scheme2From >= .Scheme1From And Me.Scheme2From <= .Scheme1To) And _
                        Me.Scheme2To > .Scheme1To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0070") & "|"
                        End If
                        If (Me.Scheme2From >= .Scheme2From And Me.Scheme2From <= .Scheme2To) And _
                        Me.Scheme2To > .Scheme2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0070") & "|"
                        End If
                        If (Me.Scheme2From >= .Scheme3From And Me.Scheme2From <= .Scheme3To) And _
                        Me.Scheme2To > .Scheme3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0070") & "|"
                        End If

                        If lblnOK Then
                            If Me.Scheme1From > .Scheme1To Then
                                If .Scheme2From = 0 And .Scheme2To = 0 Then
                                    If Me.Scheme1From < .Scheme3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0071") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Scheme1From > .Scheme2To Then
                                        If .Scheme3From = 0 And .Scheme3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0071") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Scheme1From < .Scheme2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0071") & "|"
                                    End If
                                    If lblnOK Then
                                        If Me.Scheme1From < .Scheme3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0071") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Scheme3
            lblnOK = True
            With lobjBankCreditLine
                ' Third scheme slot. It runs the same outside-all and overlap tests against the
                ' bank's scheme ranges, with its own message codes.
                If Me.Scheme3From > 0 Then
                    If Me.Scheme3From < .Scheme1From And Me.Scheme3From < .Scheme2From And Me.Scheme3From < .Scheme3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0072") & "|"
                    Else
                        'Check overlap
                        If (Me.Scheme3From >= .Scheme1From And Me.Scheme3From <= .Scheme1To) And _
                        Me.Scheme3To > .Scheme1To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0073") & "|"
                        End If
                        If (Me.Scheme3From >= .Scheme2From And Me.Scheme3From <= .Scheme2To) And _
                        Me.Scheme3To > .Scheme2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0073") & "|"
                        End If
                        If (Me.Scheme3From >= .Scheme3From And Me.Scheme3From <= .Scheme3To) And _
                        Me.Scheme3To > .Scheme3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0073") & "|"
                        End If

                        If lblnOK Then
                            If Me.Scheme1From > .Scheme1To Then
                                If .Scheme2From = 0 And .Scheme2To = 0 Then
                                    If Me.Scheme1From < .Scheme3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0074") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Scheme1From > .Scheme2To Then
                                        If .Scheme3From = 0 And .Scheme3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0074") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Scheme1From < .Scheme2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0074") & "|"
                                    End If
                                    If lblnOK Then
                                        If Me.Scheme1From < .Scheme3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0074") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Industry 1
            lblnOK = True
            With lobjBankCreditLine
                ' Industry slots follow the same pattern, tested against the bank's Industry
                ' bounds.
                If Me.Industry1From > 0 Then
                    If Me.Industry1From < .Industry1From And Me.Industry1From < .Industry2From And Me.Industry1From < .Industry3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0075") & "|"
                    Else
                        'Check overlap
                        If (Me.Industry1From >= .Industry1From And Me.Industry1From <= .Industry1To) And _
                        Me.Industry1To > .Industry1To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0076") & "|"
                        End If
                        If (Me.Industry1From >= .Industry2From And Me.Industry1From <= .Industry2To) And _
                        Me.Industry1To > .Industry2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0076") & "|"
                        End If
                        If (Me.Industry1From >= .Industry3From And Me.Industry1From <= .Industry3To) And _
                        Me.Industry1To > .Industry3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0076") & "|"
                        End If

                        If lblnOK Then
                            If Me.Industry1From > .Industry1To Then
                                If .Industry2From = 0 And .Industry2To = 0 Then
                                    If Me.Industry1From < .Industry3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0077") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Industry1From > .Industry2To Then
                                        If .Industry3From = 0 And .Industry3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0077") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Industry1From < .Industry2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0077") & "|"
                                    End If
                                    If lblnOK Then
                                        If Me.Industry1From < .Industry3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0077") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Industry 2
            lblnOK = True
            With lobjBankCreditLine
                ' Second industry slot. It runs the same outside-all and overlap tests against the
                ' bank's three industry ranges.
                If Me.Industry2From > 0 Then
                    If Me.Industry2From < .Industry1From And Me.Industry2From < .Industry2From And Me.Industry2From < .Industry3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0078") & "|"
                    Else
                        'Check overlap
                        If (Me.Industry2From >= .Industry1From And Me.Industry2From <= .Industry1To) And _
                        Me.Industry2To > .Industry1To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0079") & "|"
                        End If
                        If (Me.Industry2From >= .Industry2From And Me.Industry2From <= .Industry2To) And _
                        Me.Industry2To > .Industry2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0079") & "|"
                        End If
                        If (Me.Industry2From >= .Industry3From And Me.Industry2From <= .Industry3To) And _
                        Me.Industry2To > .Industry3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0079") & "|"
                        End If

                        If lblnOK Then
                            If Me.Industry1From > .Industry1To Then
                                If .Industry2From = 0 And .Industry2To = 0 Then
                                    If Me.Industry1From < .Industry3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0080") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Industry1From > .Industry2To Then
                                        If .Industry3From = 0 And .Industry3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0080") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Industry1From < .Industry2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0080") & "|"
                                    End If
                                    If lblnOK Then
                                        If Me.Industry1From < .Industry3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0080") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Industry 3
            lblnOK = True
            With lobjBankCreditLine
                ' Third industry slot. It runs the same outside-all and overlap tests against the
                ' bank's industry ranges, with its own message codes.
                If Me.Industry3From > 0 Then
                    If Me.Industry3From < .Industry1From And Me.Industry3From < .Industry2From And Me.Industry3From < .Industry3From Then
                        lblnRetval = False
                        lblnOK = False
                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0081") & "|"
                    Else
                        'Check overlap
                        If (Me.Industry3From >= .Industry1From And Me.Industry3From <= .Industry1To) And _
                        Me.Industry3To > .Industry1To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0082") & "|"
                        End If
                        If (Me.Industry3From >= .Industry2From And Me.Industry3From <= .Industry2To) And _
                        Me.Industry3To > .Industry2To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0082") & "|"
                        End If
                        If (Me.Industry3From >= .Industry3From And Me.Industry3From <= .Industry3To) And _
                        Me.Industry3To > .Industry3To Then
                            lblnRetval = False
                            lblnOK = False
                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0082") & "|"
                        End If

                        If lblnOK Then
                            If Me.Industry1From > .Industry1To Then
                                If .Industry2From = 0 And .Industry2To = 0 Then
                                    If Me.Industry1From < .Industry3From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0083") & "|"
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Industry1From > .Industry2To Then
                                        If .Industry3From = 0 And .Industry3To = 0 Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0083") & "|"
                                        End If
                                    End If
                                End If
                                If lblnOK Then
                                    If Me.Industry1From < .Industry2From Then
                                        lblnRetval = False
                                        lblnOK = False
                                        ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0083") & "|"
                                    End If
                                    If lblnOK Then
                                        If Me.Industry1From < .Industry3From Then
                                            lblnRetval = False
                                            lblnOK = False
                                            ErrorString = ErrorString & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0083") & "|"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With

            ' The result is set only here, so every Exit Function above returns False whatever
            ' lblnRetval holds.
            IsValid = lblnRetval
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            lobjBankCreditLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises a pending line. A line with Authorised = 0 is refused, and the operator who
    ''' entered it may not authorise it. When Authorised is 1 the customer is checked again with
    ''' blnAuthorise set. The line is saved with the supervisor and Authorised = 0 before the bank
    ''' line moves Amount from shadow to used.
    ''' </summary>
    Public Function PassCrLine(ByVal mCrLineNo As Short, ByVal mCustNo As Int32, ByVal mSupervisorId As Int16) As Boolean
        ' mCrLineNo and mSupervisorId are Int16, so a caller holding a line number or supervisor
        ' id above 32,767 gets an OverflowException when converting the argument. The supervisor
        ' id is widened to Integer when it is stored in Supervisor.
        Dim lobjDCustCrLine As dCustomerCreditLine
        Dim lblnResult As Boolean
        Dim lrsDate As DataTable
        Try
            ' GetRecord replaces every property with the stored values, so anything the caller set
            ' on the object beforehand is discarded. It also loads the rsMain row that FillRs
            ' writes into below.
            If Me.GetRecord(mCrLineNo, mCustNo) Then
                If Me.Authorised = 0 Then
                    ' The message is filled with the Supervisor recorded on the loaded line, not
                    ' with the caller's id.
                    Me.ErrorString = String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0084"), Supervisor)
                    Exit Function
                End If

                ' Maker-checker rule: the supervisor id must differ from the line's OperatorID.
                If Me.OperatorID = mSupervisorId Then
                    Me.ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0085")
                    Exit Function
                End If
                ' blnAuthorise set here makes IsValidCustomer skip the new-credit-line check
                ' during authorisation.
                If Me.Authorised = 1 Then
                    blnAuthorise = True
                    ' If the customer check fails, the function returns False with ErrorString
                    ' holding the customer object's message, and nothing is saved. blnAuthorise
                    ' stays True on this object afterwards, so any later IsValidCustomer call on
                    ' it also skips the new-credit-line check.
                    If Not IsValidCustomer(Me.CustNo) Then
                        PassCrLine = False
                        Exit Function
                    End If
                End If
                ' Both values are set before FillRs so they are written with the row.
                Me.Supervisor = mSupervisorId
                Me.Authorised = 0

                ' rsMain still holds the row GetRecord read. FillRs now overwrites it with the
                ' loaded values plus the new Supervisor and Authorised.
                FillRs()
                lobjDCustCrLine = New dCustomerCreditLine
                lblnResult = lobjDCustCrLine.InsertUpdateRecord(rsMain)
                If lblnResult = False Then
                    ' The row save failed before the bank line was touched, so the bank line's
                    ' shadow and used amounts stay as they were.
                    ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0086")
                    rsMain = Nothing
                    lobjDCustCrLine = Nothing
                    Exit Function
                End If
                ' The result follows the bank line update. It is False, with ErrorString
                ' unchanged, when the bank line cannot be found.
                PassCrLine = UpdateBankCrLineForAutho(TransactionPassRejectEnum.Pass)
                If PassCrLine = True Then
                Else
                    PassCrLine = False
                    Exit Function
                End If
            Else
                ' Reached when no line matches mCrLineNo and mCustNo.
                Me.ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0087")
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassCrLine", gModuleName)
        Finally
            lrsDate = Nothing
            ' Clearing rsMain here means it is released on every exit, success included, so the
            ' object must load the row again before another save.
            rsMain = Nothing
            lobjDCustCrLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rejects a pending line. Status becomes 9 and Authorised 0, and the bank line's ShadowUsedAmt
    ''' is released without touching UsedAmount. The customer's capital is then reduced by the
    ''' line's amounts, and the line itself is saved last.
    ''' </summary>
    Public Function RejectCrLine(ByVal mCrLineNo As Short, ByVal mCustNo As Int32, ByVal mSupervisorId As Int16) As Boolean
        ' The same Int16 limits on the line number and supervisor id apply as in PassCrLine.
        Dim lobjDCustCrLine As dCustomerCreditLine

        Dim lblnResult As Boolean
        Dim objCust As dCustomer
        Dim lrsCust As DataTable
        Try
            ' As in PassCrLine, GetRecord replaces the properties with the stored values and loads
            ' rsMain, so the Amount and NonFundAmount used below are the saved ones.
            If Me.GetRecord(mCrLineNo, mCustNo) Then
                ' As in PassCrLine, a line with Authorised = 0 is refused, and the message shows
                ' the recorded Supervisor.
                If Me.Authorised = 0 Then
                    Me.ErrorString = String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0088"), Supervisor)
                    Exit Function
                End If
                ' No comparison with OperatorID is made here, and the customer is not checked
                ' again; the given supervisor id is simply recorded.
                Me.Supervisor = mSupervisorId
                ' Status 9 is the value this class writes on rejection. No other method in this
                ' class sets it or reads it.
                Me.Status = 9
                Me.Authorised = 0


                FillRs()
                lobjDCustCrLine = New dCustomerCreditLine
                ' lblnResult from the bank update is replaced by the row save below without being
                ' read, so the rejection goes on even when the bank line is missing or its save
                ' fails.
                lblnResult = UpdateBankCrLineForAutho(TransactionPassRejectEnum.Reject)

                objCust = New dCustomer()
                ' The parentheses around CustNo make VB pass a copy of the value, even if the
                ' parameter is declared ByRef.
                lrsCust = objCust.GetRecord((CustNo), "")

                ' FundedCapital and NonFundedCapital are reduced only when FundedCapital is
                ' non-null and above zero, and then both together. Example: FundedCapital 500,000
                ' and NonFundedCapital 80,000, less Amount 200,000 and NonFundAmount 30,000, leave
                ' 300,000 and 50,000.
                If lrsCust.Rows.Count > 0 Then
                    If Not IsDBNull(lrsCust.Rows(0).Item("FundedCapital")) Then
                        If lrsCust.Rows(0).Item("FundedCapital") > 0 Then
                            ' This subtracts the same stored Amount and NonFundAmount that the
                            ' insert path added to the customer's capital, so a rejection undoes
                            ' that addition for a line whose values were not changed in between.
                            lrsCust.Rows(0).Item("FundedCapital") = lrsCust.Rows(0).Item("FundedCapital") - Amount
                            lrsCust.Rows(0).Item("NonFundedCapital") = lrsCust.Rows(0).Item("NonFundedCapital") - NonFundAmount
                            ' If the customer update fails, the credit line row is not saved.
                            If Not objCust.InsertUpdateRecord(lrsCust) Then
                                ' By this point the bank line's ShadowUsedAmt has already been
                                ' reduced, and the credit line row is left unsaved.
                                ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0089") & "|"
                                RejectCrLine = False
                                Exit Function
                            End If
                        End If
                    End If
                End If
                ' The credit line row is written only after the bank line and customer updates
                ' above.
                lblnResult = lobjDCustCrLine.InsertUpdateRecord(rsMain)
                If lblnResult = False Then
                    ' The bank line and customer updates above have already been saved when this
                    ' failure is reported.
                    ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0090")
                    rsMain = Nothing
                    lobjDCustCrLine = Nothing

                    Exit Function
                End If
                ' True is returned only after the line row itself has been saved; earlier steps
                ' that did not stop the flow do not affect it.
                RejectCrLine = True
            Else
                ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0087")
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectCrLine", gModuleName)
        Finally
            objCust = Nothing
            lrsCust = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Share capital check for a total funded credit amount. The first slab row found for
    ''' mPatternNo and crTotalCrAmount sets the requirement: Direct when above 0, otherwise
    ''' crTotalCrAmount × Percentage / 100, raised to Minimum if lower. Above crTotalShareValue it
    ''' returns True with the shortfall in crRtnDiffAmt; otherwise False, crRtnDiffAmt untouched.
    ''' Also False when no slab row matches.
    ''' </summary>
    Public Function FlashShareCapitalShortMsg(ByVal mPatternNo As Short, ByVal crTotalCrAmount As Decimal, ByVal crTotalShareValue As Decimal, ByRef crRtnDiffAmt As Object) As Boolean
        Dim pobjShareCapitalShortFall As dShareCapitalShortFall
        Dim lcolShareCapitalShortFall As DataTable
        Dim cDirect As Decimal
        Dim cPercentage As Decimal
        Dim cMinimum As Decimal
        Dim cCrAmount As Decimal
        Try
            pobjShareCapitalShortFall = New dShareCapitalShortFall
            ' crTotalCrAmount chooses the slab row and is also the base for the percentage below.
            lcolShareCapitalShortFall = pobjShareCapitalShortFall.GetRecordByAmtCond(mPatternNo, crTotalCrAmount)
            FlashShareCapitalShortMsg = False
            'Fetch record for specified pattern no where amount >=Total funded cr amt
            If lcolShareCapitalShortFall.Rows.Count > 0 Then
                ' Null slab values count as 0. A null Direct falls through to the percentage path,
                ' and a null Minimum sets no floor.
                cDirect = IIf(IsDBNull(lcolShareCapitalShortFall.Rows(0).Item("Direct")), 0, lcolShareCapitalShortFall.Rows(0).Item("Direct"))
                cPercentage = IIf(IsDBNull(lcolShareCapitalShortFall.Rows(0).Item("Percentage")), 0, lcolShareCapitalShortFall.Rows(0).Item("Percentage"))
                cMinimum = IIf(IsDBNull(lcolShareCapitalShortFall.Rows(0).Item("Minimum")), 0, lcolShareCapitalShortFall.Rows(0).Item("Minimum"))
                ' A positive Direct amount overrides Percentage and Minimum. Example: Direct
                ' 30,000 against a share value of 18,000 gives a shortfall of 12,000.
                If cDirect > 0 Then
                    ' A Direct amount equal to the share value is not a shortfall. Example: Direct
                    ' 18,000 against a share value of 18,000 returns False.
                    If cDirect > crTotalShareValue Then
                        FlashShareCapitalShortMsg = True
                        crRtnDiffAmt = cDirect - crTotalShareValue
                    End If
                Else
                    ' Example: 500,000 × 5 / 100 = 25,000. With Minimum 10,000 the requirement
                    ' stays 25,000, and a share value of 18,000 gives a shortfall of 7,000.
                    cCrAmount = crTotalCrAmount * cPercentage / 100
                    ' With Percentage null or 0, the requirement is just Minimum. If Minimum is
                    ' also 0, no non-negative share value produces a shortfall.
                    If cCrAmount <= cMinimum Then
                        cCrAmount = cMinimum
                    End If
                    If cCrAmount > crTotalShareValue Then
                        crRtnDiffAmt = cCrAmount - crTotalShareValue
                        FlashShareCapitalShortMsg = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FlashShareCapitalShortMsg", gModuleName)
        Finally
            lcolShareCapitalShortFall = Nothing
            pobjShareCapitalShortFall = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the bank Amount less UsedAmount, or 0 when the bank line is missing. ShadowUsedAmt
    ''' is not subtracted, so this figure can be larger than the headroom IsValid allows.
    ''' </summary>
    Public Function GetMaxAmtTobeAlloted(ByVal lgBankCrLine As Integer) As Decimal

        Dim lobjBankCreditLine As bBankCreditLine

        Try
            lobjBankCreditLine = New bBankCreditLine
            ' Example: bank Amount 1,000,000, UsedAmount 600,000 and ShadowUsedAmt 150,000 give
            ' 400,000 here, against the 250,000 that IsValid would allow.
            If lobjBankCreditLine.GetRecord(lgBankCrLine) Then
                GetMaxAmtTobeAlloted = lobjBankCreditLine.Amount - lobjBankCreditLine.UsedAmount
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxAmtTobeAlloted", gModuleName)
        Finally
            lobjBankCreditLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the customer number to the data object and returns its table unchanged.
    ''' </summary>
    Public Function GetListForCustomer(ByVal lngCustNo As Integer) As DataTable
        Dim lobjDCustCrLine As dCustomerCreditLine
        Try
            lobjDCustCrLine = New dCustomerCreditLine
            GetListForCustomer = lobjDCustCrLine.GetListForCustomer(lngCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomer", gModuleName)
        Finally
            lobjDCustCrLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' intCrLineNo is Int16, so a line number above 32,767 overflows when the caller converts it.
    ''' </summary>
    Public Function GetListForCustomerAcWise(ByVal lngCustNo As Integer, ByVal intCrLineNo As Short) As DataTable
        Dim lobjDCustCrLine As dCustomerCreditLine
        Try
            lobjDCustCrLine = New dCustomerCreditLine
            GetListForCustomerAcWise = lobjDCustCrLine.GetListForCustomerAcWise(lngCustNo, intCrLineNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomerAcWise", gModuleName)
        Finally
            lobjDCustCrLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds Amount to the bank line's ShadowUsedAmt, holding it until authorisation. The parameter
    ''' is Int16, so a BankCrLineNo above 32,767 throws OverflowException when passed in.
    ''' </summary>
    Private Function UpdateBankCreditLine(ByVal intBankCrLineNo As Int16) As Boolean
        Dim lobjBankCrLine As bBankCreditLine
        Try
            lobjBankCrLine = New bBankCreditLine
            ' The bank object is loaded, its ShadowUsedAmt is changed in memory and then saved
            ' with DataUpdateEnum.Update. Example: shadow 150,000 plus Amount 200,000 gives
            ' 350,000.
            If lobjBankCrLine.GetRecord(intBankCrLineNo) Then
                lobjBankCrLine.ShadowUsedAmt = lobjBankCrLine.ShadowUsedAmt + Amount
                ' The bank object's save result becomes this function's result. The bank object's
                ' error text is not copied into ErrorString here, unlike in
                ' UpdateBankCrLineForAutho.
                UpdateBankCreditLine = lobjBankCrLine.InsertUpdateRecord(DataUpdateEnum.Update)
            Else
                UpdateBankCreditLine = False
                ' Only the not-found case sets ErrorString in this function.
                ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0091")
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBankCreditLine", gModuleName)
        Finally
            lobjBankCrLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The new-credit-line check is requested only when not authorising and InsertUpdateIndicator
    ''' is 0. On failure ErrorString is replaced by the customer object's message.
    ''' </summary>
    Public Function IsValidCustomer(ByVal lgCustNo As Int32) As Boolean
        Dim lobjCustomer As bCustomer
        Try
            lobjCustomer = New bCustomer()
            IsValidCustomer = True
            ' ToCheckForNewCreditLine is set to False first, so only the nested test below can
            ' turn it on.
            lobjCustomer.ToCheckForNewCreditLine = False
            If blnAuthorise = False Then
                If Me.InsertUpdateIndicator = 0 Then
                    lobjCustomer.ToCheckForNewCreditLine = True
                End If
            End If
            ' The account type and the remaining arguments are the same on every call. Only the
            ' customer number and ToCheckForNewCreditLine vary between calls.
            If lobjCustomer.IsValidCustomer(lgCustNo, AccountTypesEnum.ToChkForNewCrline, Nothing, False, False) = False Then
                IsValidCustomer = False
                ErrorString = lobjCustomer.ErrorStr
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustomer", gModuleName)
        Finally
            lobjCustomer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A null FundedCapital counts as 0 before Amount is added. Example: 300,000 + 200,000 =
    ''' 500,000. Returns True when the customer row is not found, since nothing is written.
    ''' </summary>
    Private Function UpdateCustomerFundedCapital() As Boolean
        Dim lobjCustomer As dCustomer
        Dim lrsDate As DataTable
        ' The result is set before the Try, so when no customer row is found the function still
        ' returns True without writing anything.
        UpdateCustomerFundedCapital = True
        Try
            lobjCustomer = New dCustomer()

            lrsDate = lobjCustomer.GetRecord((Me.CustNo), "")
            If lrsDate.Rows.Count > 0 Then
                If IsDBNull(lrsDate.Rows(0).Item("FundedCapital")) Then
                    lrsDate.Rows(0).Item("FundedCapital") = Amount
                Else
                    ' The column value is an Object, so this addition is late-bound and the sum is
                    ' stored back into the same cell before the save.
                    lrsDate.Rows(0).Item("FundedCapital") = lrsDate.Rows(0).Item("FundedCapital") + Amount
                End If
                UpdateCustomerFundedCapital = lobjCustomer.InsertUpdateRecord(lrsDate)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerFundedCapital", gModuleName)
        Finally
            lrsDate = Nothing
            lobjCustomer = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds NonFundAmount straight to the bank line's UsedNonFundAmt, with no shadow stage. The
    ''' bank line number has the same Int16 limit as in UpdateBankCreditLine.
    ''' </summary>
    Private Function UpdateBankNonFundingAmt(ByVal intBankCrLineNo As Int16) As Boolean
        Dim lobjBankCrLine As bBankCreditLine
        Try
            lobjBankCrLine = New bBankCreditLine
            If lobjBankCrLine.GetRecord(intBankCrLineNo) Then
                ' Example: UsedNonFundAmt 350,000 plus NonFundAmount 30,000 gives 380,000. There
                ' is no later step on authorisation that moves this figure.
                lobjBankCrLine.UsedNonFundAmt = lobjBankCrLine.UsedNonFundAmt + NonFundAmount
                UpdateBankNonFundingAmt = lobjBankCrLine.InsertUpdateRecord(DataUpdateEnum.Update)
            Else

                UpdateBankNonFundingAmt = False
                ' Same message as UpdateBankCreditLine's not-found case. On insert, the following
                ' UpdateCustomerNonFundedCapital call overwrites this function's result.
                ErrorString = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0091")
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBankNonFundingAmt", gModuleName)
        Finally
            lobjBankCrLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same rules as UpdateCustomerFundedCapital, applied to NonFundedCapital and NonFundAmount.
    ''' </summary>
    Private Function UpdateCustomerNonFundedCapital() As Boolean
        Dim lobjCustomer As dCustomer
        Dim lrsDate As DataTable
        UpdateCustomerNonFundedCapital = True
        Try
            lobjCustomer = New dCustomer()

            lrsDate = lobjCustomer.GetRecord((Me.CustNo), "")
            If lrsDate.Rows.Count > 0 Then
                If IsDBNull(lrsDate.Rows(0).Item("NonFundedCapital")) Then
                    lrsDate.Rows(0).Item("NonFundedCapital") = NonFundAmount
                Else
                    ' Example: NonFundedCapital 50,000 plus NonFundAmount 30,000 gives 80,000. A
                    ' null NonFundedCapital is replaced by 30,000.
                    lrsDate.Rows(0).Item("NonFundedCapital") = lrsDate.Rows(0).Item("NonFundedCapital") + NonFundAmount
                End If
                UpdateCustomerNonFundedCapital = lobjCustomer.InsertUpdateRecord(lrsDate)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerNonFundedCapital", gModuleName)
        Finally
            lrsDate = Nothing
            lobjCustomer = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The bank line's NonFundAmount less UsedNonFundAmt, the same headroom IsValid uses for
    ''' non-fund amounts; 0 when the bank line is missing.
    ''' </summary>
    Public Function GetBanksAvailableNonFundAmt(ByVal lgBankCrLine As Integer) As Decimal
        Dim lobjBankCreditLine As bBankCreditLine
        Try
            lobjBankCreditLine = New bBankCreditLine()
            If lobjBankCreditLine.GetRecord(lgBankCrLine) Then
                ' Example: bank NonFundAmount 400,000 and UsedNonFundAmt 350,000 give 50,000, the
                ' most a new line's NonFundAmount may be.
                GetBanksAvailableNonFundAmt = lobjBankCreditLine.NonFundAmount - lobjBankCreditLine.UsedNonFundAmt
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBanksAvailableNonFundAmt", gModuleName)
        Finally
            lobjBankCreditLine = Nothing
        End Try
    End Function
    'Credit line Details Reports
    Public Function RsCustCrLineForReport(ByRef blndata As Boolean, ByVal Stdate As Object, ByVal Endate As Object, ByVal CatIndx As Short, ByRef StCustno As Integer, ByRef EnCustno As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal ind As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Stdate and Endate go through CDate, so DBNull or text that is not a date throws before
        ' the report is built. When the data layer sets blndata to False, Nothing is returned
        ' instead of the report.
        Dim lobjDCustCrLine As dCustomerCreditLine
        Try
            lobjDCustCrLine = New dCustomerCreditLine
            Dim crpreport As CrystalDecisions.CrystalReports.Engine.ReportDocument
            ' blndata is read after this call, so the value left in it by the data layer decides
            ' whether the report is returned.
            crpreport = lobjDCustCrLine.RsCustCrLineForReport(blndata, CDate(Stdate), CDate(Endate), CatIndx, StCustno, EnCustno, userid, terminalid, ind)
            If blndata = False Then
                RsCustCrLineForReport = Nothing
                Exit Function
            End If

            RsCustCrLineForReport = crpreport
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RsCustCrLineForReport", gModuleName)
        Finally
            lobjDCustCrLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the customer and line numbers to the data object and returns its purpose list
    ''' unchanged. iCrLineNo is Int16.
    ''' </summary>
    Public Function GetPurposeListByCustCrLine(ByVal lgCustNo As Int32, ByVal iCrLineNo As Short) As DataTable
        Dim objDCustCreditLine As dCustomerCreditLine
        Try
            objDCustCreditLine = New dCustomerCreditLine
            GetPurposeListByCustCrLine = objDCustCreditLine.GetPurposeListByCustCrLine(lgCustNo, iCrLineNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPurposeListByCustCrLine", gModuleName)
        Finally
            objDCustCreditLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the customer and line numbers to the data object and returns its scheme list
    ''' unchanged.
    ''' </summary>
    Public Function GetSchemeListByCustCrLine(ByVal lgCustNo As Int32, ByVal iCrLineNo As Short) As DataTable
        Dim objDCustCreditLine As dCustomerCreditLine
        Try
            objDCustCreditLine = New dCustomerCreditLine
            GetSchemeListByCustCrLine = objDCustCreditLine.GetSchemeListByCustCrLine(lgCustNo, iCrLineNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSchemeListByCustCrLine", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the customer and line numbers to the data object and returns its industry list
    ''' unchanged.
    ''' </summary>
    Public Function GetIndustryListByCustCrLine(ByVal lgCustNo As Int32, ByVal iCrLineNo As Short) As DataTable
        Dim objDCustCreditLine As dCustomerCreditLine
        Try
            objDCustCreditLine = New dCustomerCreditLine
            GetIndustryListByCustCrLine = objDCustCreditLine.GetIndustryListByCustCrLine(lgCustNo, iCrLineNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIndustryListByCustCrLine", gModuleName)
        Finally
            objDCustCreditLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes Amount off the bank line's ShadowUsedAmt in every case; only a Pass adds it to
    ''' UsedAmount. Example: shadow 300, used 400, Amount 200. A Pass leaves shadow 100 and used
    ''' 600; a Reject leaves shadow 100 and used 400.
    ''' </summary>
    Private Function UpdateBankCrLineForAutho(ByVal intPassRej As TransactionPassRejectEnum) As Boolean
        Dim lobjBankCrLine As bBankCreditLine
        Try
            lobjBankCrLine = New bBankCreditLine
            ' When the bank line is not found the function returns False and leaves ErrorString as
            ' it was.
            If lobjBankCrLine.GetRecord(Me.BankCrLineNo) Then
                ' Me.Amount is the line's amount as the caller last held it. In PassCrLine and
                ' RejectCrLine it comes from GetRecord; in InsertUpdateRecord it comes from the
                ' row reloaded after the save.
                lobjBankCrLine.ShadowUsedAmt = lobjBankCrLine.ShadowUsedAmt - Me.Amount
                If intPassRej = TransactionPassRejectEnum.Pass Then
                    lobjBankCrLine.UsedAmount = lobjBankCrLine.UsedAmount + Me.Amount
                End If
                ' When the save fails, the bank object's ErrorStr replaces ErrorString and False
                ' is returned; only a successful save returns True.
                If Not lobjBankCrLine.InsertUpdateRecord(DataUpdateEnum.Update) Then
                    UpdateBankCrLineForAutho = False
                    ErrorString = lobjBankCrLine.ErrorStr
                    Exit Function
                Else
                    UpdateBankCrLineForAutho = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBankCrLineForAutho", gModuleName)
        Finally
            lobjBankCrLine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks the data object whether the customer already holds a line on the given bank line, of
    ''' the guarantee or credit kind as selected by pIsGuaranteeLine, and returns its answer.
    ''' </summary>
    Public Function CheckCustCrLineExists(ByVal pCustNo As Int32, ByVal pBankCrLine As Int32, ByVal pIsGuaranteeLine As Boolean) As Boolean
        Dim objCustCreditLine As dCustomerCreditLine
        Try
            objCustCreditLine = New dCustomerCreditLine
            CheckCustCrLineExists = objCustCreditLine.CheckCustCrLineExists(pCustNo, pBankCrLine, pIsGuaranteeLine)
            objCustCreditLine = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCustCrLineExists", gModuleName)
        Finally
            objCustCreditLine = Nothing
        End Try
    End Function
End Class
