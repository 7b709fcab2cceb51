' Holds one row of a batch-transaction table, keyed by branch, batch id, primary account and batch
' serial number, and runs the authorisation step that turns a whole batch into postings. The
' properties are copied to and from a single-row DataTable (rsMain) by FillProperties and FillRs,
' which GetRecord and InsertUpdateRecord call around the dTrnNormalAscii data class. IsValid runs
' the entry-time checks through bDailyTransactions. PassReject reads the batch in three row
' groups, stamps every row as authorised (and rejected when asked), and on pass posts each group
' through one shared bDailyTransactions object whose scroll id links the legs, raising NotifyUser
' as it goes. Each method, though not the properties, rethrows failures wrapped by LANVOVEXError
' with its own name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass


''' <summary>
''' An instance holds one batch row at a time: GetRecord replaces it and InsertUpdateRecord writes
''' it back, while PassReject and the list methods work on their own tables and leave rsMain and the
''' properties alone.
''' </summary>
Public Class bTrnNormalAscii
	Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnNormalAscii"

    'Properties 

    Private mvarBranchCode As Int32
    Private mvarBatchID As Int32
    ''' <summary>
    ''' Account numbers are held as Double; FillRs compares them with 0, so an unset account number
    ''' of 0 is stored as DBNull.
    ''' </summary>
    Private mvarPrimaryAcno As Double
    Private mvarBatchSrNo As Int32
    Private mvarAcno As Double
    ''' <summary>
    ''' Typed Object rather than Date so that it can carry DBNull: FillProperties keeps a null
    ''' TrnDate as DBNull, and FillRs writes it back unchanged with no zero-to-null mapping.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarCrDr As Int16
    Private mvarAmount As Decimal
    Private mvarChequeNumber As Int32
    Private mvarParticulars As String
    Private mvarEntryNode As Int32
    Private mvarOperator As Int32
    Private mvarSupervisor As Int32
    Private mvarAuthorised As Int16
    Private mvarAuthorisationNode As Int32
    Private mvarStatus As Int16
    Private mvarInValid As Int16
    Private mvarReturnReason As Int16

    ''' <summary>
    ''' IsValid resets this to False on every call.
    ''' </summary>
    Public InValidAccount As Boolean
    ''' <summary>
    ''' Set by IsValid only when validation fails, and by PassReject when the batch has no
    ''' first-group rows; a success does not clear it, so an earlier message can remain.
    ''' </summary>
    Public ErrorStr As String

    ' Extended Properties
    Private mvarCurrencyCode As String
    ''' <summary>
    ''' The three currency fields are read and written directly as fields by FillProperties and
    ''' FillRs rather than through the properties; the result is the same, because the setters only
    ''' store the value.
    ''' </summary>
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal
    Private mvarAcName As String
    Private mvarErDes As String
    ''' <summary>
    ''' Backs OperatorStr, which neither FillProperties nor FillRs touches, so this class does not
    ''' persist it.
    ''' </summary>
    Private mvarOprStr As String

    ''' <summary>
    ''' The single-row table that links the properties to the database: GetRecord fills it,
    ''' FillProperties reads row 0, FillRs writes row 0, and InsertUpdateRecord hands the whole
    ''' table to the data class.
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' Raised by PassReject during a pass with a formatted resource message that carries an account
    ''' number and the posting's TrnAuto, once for each posting that passed validation (in the first
    ''' group, only when its insert also returned True).
    ''' </summary>
    Public Event NotifyUser(ByVal strNotifyMsg As String)

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property BatchID() As Int32
        Get
            BatchID = mvarBatchID
        End Get
        Set(ByVal Value As Int32)
            mvarBatchID = Value
        End Set
    End Property

    Public Property PrimaryAcno() As Double
        Get
            PrimaryAcno = mvarPrimaryAcno
        End Get
        Set(ByVal Value As Double)
            mvarPrimaryAcno = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property CrDr() As Int16
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Int16)
            mvarCrDr = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property ChequeNumber() As Int32
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal Value As Int32)
            mvarChequeNumber = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property EntryNode() As Int32
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Int32)
            mvarEntryNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the Operator column in both FillProperties and FillRs.
    ''' </summary>
    Public Property OperatorID() As Int32
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property

    Public Property OperatorStr() As String
        Get
            OperatorStr = mvarOprStr
        End Get
        Set(ByVal Value As String)
            mvarOprStr = Value
        End Set
    End Property

    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Int16)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property AuthorisationNode() As Int32
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal Value As Int32)
            mvarAuthorisationNode = Value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property InValid() As Int16
        Get
            InValid = mvarInValid
        End Get
        Set(ByVal Value As Int16)
            mvarInValid = Value
        End Set
    End Property

    Public Property BatchSrNo() As Int32
        Get
            BatchSrNo = mvarBatchSrNo
        End Get
        Set(ByVal Value As Int32)
            mvarBatchSrNo = Value
        End Set
    End Property

    Public Property ReturnReason() As Int16
        Get
            ReturnReason = mvarReturnReason
        End Get
        Set(ByVal Value As Int16)
            mvarReturnReason = Value
        End Set
    End Property

    'Extended Properties
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled by IsValid from the validator's DispAcName, whether or not validation passes.
    ''' </summary>
    Public Property AcName() As String
        Get
            AcName = mvarAcName
        End Get
        Set(ByVal Value As String)
            mvarAcName = Value
        End Set
    End Property

    Public Property ErrorDesc() As String
        Get
            ErrorDesc = mvarErDes
        End Get
        Set(ByVal Value As String)
            mvarErDes = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numbers and "" for
    ''' strings; TrnDate is the one column that keeps DBNull. The table must have at least one row,
    ''' since Rows(0) on an empty table throws. IIf evaluates both of its arguments and returns
    ''' Object, so each column is read twice and converted implicitly to the property type, which
    ''' Option Strict Off allows.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                BatchID = IIf(IsDBNull(.Rows(0).Item("BatchId")), 0, .Rows(0).Item("BatchId"))
                PrimaryAcno = IIf(IsDBNull(.Rows(0).Item("PrimaryAcno")), 0, .Rows(0).Item("PrimaryAcno"))
                BatchSrNo = IIf(IsDBNull(.Rows(0).Item("BatchSrNo")), 0, .Rows(0).Item("BatchSrNo"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), System.DBNull.Value, .Rows(0).Item("TrnDate"))
                CrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, .Rows(0).Item("CrDr"))
                Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                ChequeNumber = IIf(IsDBNull(.Rows(0).Item("ChequeNumber")), 0, .Rows(0).Item("ChequeNumber"))
                Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                AuthorisationNode = IIf(IsDBNull(.Rows(0).Item("AuthorisationNode")), 0, .Rows(0).Item("AuthorisationNode"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                InValid = IIf(IsDBNull(.Rows(0).Item("InValid")), 0, .Rows(0).Item("InValid"))
                ReturnReason = IIf(IsDBNull(.Rows(0).Item("ReturnReason")), 0, .Rows(0).Item("ReturnReason"))

                mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                mvarCurrencyRate = IIf(IsDBNull(.Rows(0).Item("CurrencyRate")), 0, .Rows(0).Item("CurrencyRate"))
                mvarCurrencyAmount = IIf(IsDBNull(.Rows(0).Item("CurrencyAmount")), 0, .Rows(0).Item("CurrencyAmount"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' The reverse of FillProperties: writes the properties into row 0, storing 0 and "" as DBNull
    ''' so that the round trip stays stable. Example: ChequeNumber 0 is written as DBNull, and
    ''' FillProperties reads that back as 0. The row must already exist.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("BatchId") = IIf(BatchID = 0, System.DBNull.Value, BatchID)
                .Rows(0).Item("PrimaryAcno") = IIf(PrimaryAcno = 0, System.DBNull.Value, PrimaryAcno)
                .Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0).Item("TrnDate") = TrnDate
                .Rows(0).Item("CrDr") = IIf(CrDr = 0, System.DBNull.Value, CrDr)
                .Rows(0).Item("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
                .Rows(0).Item("ChequeNumber") = IIf(ChequeNumber = 0, System.DBNull.Value, ChequeNumber)
                .Rows(0).Item("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
                .Rows(0).Item("Operator") = IIf(OperatorID = 0, System.DBNull.Value, OperatorID)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                ' Authorised, Status and InValid are written as they are, so 0 is stored as 0 here
                ' rather than as DBNull.
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("AuthorisationNode") = IIf(AuthorisationNode = 0, System.DBNull.Value, AuthorisationNode)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("InValid") = InValid
                .Rows(0).Item("ReturnReason") = IIf(ReturnReason = 0, System.DBNull.Value, ReturnReason)
                ' A blank currency code becomes DBNull, while the rate and the amount below are
                ' written even when they are 0.
                .Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", System.DBNull.Value, mvarCurrencyCode)
                .Rows(0).Item("CurrencyRate") = mvarCurrencyRate
                .Rows(0).Item("CurrencyAmount") = mvarCurrencyAmount

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        Finally
        End Try


    End Sub

    ''' <summary>
    ''' Loads one row by branch, batch, primary account and serial number into rsMain through
    ''' dTrnNormalAscii, then copies it into the properties. It returns True only when a row came
    ''' back. With no row, the function result stays at its default False, the properties keep their
    ''' earlier values, and rsMain holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal lgBranchId As Int32, ByVal lgBatchId As Int32, ByVal dblPrimaryAcno As Double, ByVal lgBatchSrNo As Int32) As Boolean

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            'Create an instance of the data class
            objDTrnNormalAscii = New dTrnNormalAscii
            'Get the record from the database table using the passed keys.
            rsMain = objDTrnNormalAscii.GetRecord(lgBranchId, lgBatchId, dblPrimaryAcno, lgBatchSrNo, "")

            If rsMain.Rows.Count <> 0 Then
                'Assign the database values to the object properties
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' Only the local data-class reference is dropped; rsMain keeps the loaded table for
            ' later calls to FillRs and InsertUpdateRecord.
            objDTrnNormalAscii = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves the current properties through dTrnNormalAscii. For an insert, or when nothing has
    ''' been loaded yet, rsMain is replaced by whatever GetRecord loads for serial number 0, and an
    ''' insert then appends a new row. FillRs writes the properties into row 0 and the table goes to
    ''' the data class. On success the properties are refreshed from row 0. The data class's Boolean
    ''' is returned; UpdateMode, though passed ByRef, is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            Dim lblnIsUpdate As Boolean
            'Create an instance of the data class.
            objDTrnNormalAscii = New dTrnNormalAscii()
            'Check if the update mode is add or not. And also check if the rsMain recordset is nothing then
            'add a new row to the rsMain recordset.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                'Create an instance of the empty  recordset   
                rsMain = New DataTable
                'Get the record again
                GetRecord(BranchCode, BatchID, PrimaryAcno, 0)
            End If
            'Check if the update mode is add then add a new record to the recordset
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim NewRowRsMain As DataRow = rsMain.NewRow
                rsMain.Rows.Add(NewRowRsMain)
            End If
            'Populate the database table from from the object properties
            FillRs()
            'Returns true if update or insert is successful else returns false.
            lblnIsUpdate = objDTrnNormalAscii.InsertUpdateRecord(rsMain)
            'Refresh back the object properties only if the update is successful
            If lblnIsUpdate = True Then
                FillProperties()
            End If
            InsertUpdateRecord = lblnIsUpdate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objDTrnNormalAscii = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Delegates the numbering to the data class. Like the other lookups below, it creates a fresh
    ''' dTrnNormalAscii for each call and leaves rsMain and the properties alone.
    ''' </summary>
    Public Function GetNextBatchId(ByVal lgBranchId As Int32, ByVal dblPrimaryAcno As Double) As Int32

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            objDTrnNormalAscii = New dTrnNormalAscii
            GetNextBatchId = objDTrnNormalAscii.GetNextBatchId(lgBranchId, dblPrimaryAcno)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName)
        Finally
            objDTrnNormalAscii = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data class's GetValidListByBatchId table for the three batch keys, unchanged;
    ''' GetInValidListByBatchId below is the matching call for the invalid set.
    ''' </summary>
    Public Function GetValidListByBatchId(ByVal lgBranchId As Int32, ByVal lgBatchId As Int32, ByVal dblPrimaryAcno As Double) As DataTable

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            objDTrnNormalAscii = New dTrnNormalAscii
            GetValidListByBatchId = objDTrnNormalAscii.GetValidListByBatchId(lgBranchId, lgBatchId, dblPrimaryAcno)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListByBatchId", gModuleName)
        Finally
            objDTrnNormalAscii = Nothing
        End Try

    End Function

    Public Function GetInValidListByBatchId(ByVal lgBranchId As Int32, ByVal lgBatchId As Int32, ByVal dblPrimaryAcno As Double) As DataTable

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            objDTrnNormalAscii = New dTrnNormalAscii
            GetInValidListByBatchId = objDTrnNormalAscii.GetInValidListByBatchId(lgBranchId, lgBatchId, dblPrimaryAcno)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInValidListByBatchId", gModuleName)
        Finally
            objDTrnNormalAscii = Nothing
        End Try

    End Function



    ''' <summary>
    ''' Runs the entry-time checks by copying this row into a new bDailyTransactions and calling its
    ''' IsValid. The voucher type, source module, TrnType 3 and the Entry process type are fixed
    ''' here, and ChequeDate is set to TrnDate. The result is that validator's answer; on failure
    ''' its ErrorStr is copied, and AcName is copied from DispAcName in both cases.
    ''' </summary>
    Public Function IsValid() As Boolean

        Dim lblnIsValid As Boolean
        lblnIsValid = True
        InValidAccount = False

        Dim objDailyTransactions As bDailyTransactions

        Try

            'Call all the Daily Transaction Validators 

            objDailyTransactions = New bDailyTransactions


            With objDailyTransactions

                .AcNo = Acno
                .BranchCode = BranchCode
                .TrnDate = TrnDate
                .Amount = Amount
                .CrDr = CrDr
                .ChequeDate = TrnDate
                .ChequeNumber = ChequeNumber
                .Particulars = Particulars
                .VoucherType = VoucherTypesEnum.ATMOutClearing
                .VoucherTakenFrom = ModuleTypesEnum.CTSClearing
                .TrnType = 3
                .OperatorID = OperatorID
                .EntryNode = EntryNode
                .TrnProcessType = TransProcessEnum.Entry
                lblnIsValid = .IsValid
                If Not lblnIsValid Then
                    ErrorStr = objDailyTransactions.ErrorStr
                    AcName = .DispAcName
                Else
                    AcName = .DispAcName
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objDailyTransactions = Nothing
        End Try

        Return lblnIsValid

    End Function

    ''' <summary>
    ''' Authorises or rejects a whole batch for one primary account. It reads three row groups from
    ''' GetRecordsForUpdationDuringAutho in order, stamps each row with Authorised 1, the supervisor
    ''' and the authorisation node, and saves each group back. On Reject the rows also get Status 9
    ''' and InValid 1, and nothing is posted. On Pass the first group is posted as credits, the
    ''' second as debits sharing the first group's scroll id, and the third as one summed debit to
    ''' the primary account. The return value comes from the last group save that ran.
    ''' </summary>
    Public Function PassReject(ByVal intPassRej As TransactionPassRejectEnum, ByVal lgBranchId As Int32, ByVal lgBatchId As Int32, ByVal dblPrimaryAcno As Double, ByVal lgSpr As Int32, ByVal lgAuthoNode As Int32) As Boolean


        Dim lblnIsupdate As Boolean
        Dim dblDrAmount As Decimal
        Dim lgScrollId As Int32
        Dim objDailyTrn As bDailyTransactions
        Dim dblAcNo As Double
        Dim rowDTable As DataRow

        ' Created once and reused for every late-interest and silent-interest call in the second
        ' group.
        Dim ObjUdailyTrans As New uDailyTransactions
        Dim IsSuccess As Boolean
        Dim AcType As Int32

        Dim decInterest As Decimal

        Dim Rs As DataTable
        Dim objDClearing As dTrnNormalAscii

        Try
            objDClearing = New dTrnNormalAscii
            objDailyTrn = New bDailyTransactions

            'Get all the primary account records grouped by scroll number and cr/dr nature in a select by order which
            'is not rejected.
            Rs = objDClearing.GetRecordsForUpdationDuringAutho(lgBranchId, lgBatchId, dblPrimaryAcno, 0, 2, True)

            ' With no first-group rows the method stops here: it returns False, with the resource
            ' message Msg0063 followed by "|" in ErrorStr, and the other two groups are never
            ' read.
            If Rs.Rows.Count = 0 Then
                PassReject = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0063") & "|"
            Else


                If Rs.Rows.Count > 0 Then

                    For Each Dr As DataRow In Rs.Rows
                        Dr.Item("Authorised") = 1
                        Dr.Item("Supervisor") = lgSpr
                        Dr.Item("AuthorisationNode") = lgAuthoNode
                        If intPassRej = TransactionPassRejectEnum.Reject Then
                            'Mark all the Records are Rejected and InValid
                            Dr.Item("Status") = 9 'RejectedTransaction
                            Dr.Item("InValid") = 1
                        End If

                        ' On pass each row becomes a credit posting through the shared
                        ' objDailyTrn. That object keeps its other settings from row to row, so
                        ' only the fields set here change between postings.
                        If intPassRej = TransactionPassRejectEnum.Pass Then
                            With objDailyTrn
                                .AcNo = Dr.Item("Acno")
                                ' dblAcNo ends up holding the account of the last row in this
                                ' group; the second group later passes it to CreateCFATransaction
                                ' as pDrAcNo.
                                dblAcNo = Dr.Item("Acno")
                                .BranchCode = lgBranchId
                                .Amount = Dr.Item("Amount")
                                .TrnDate = Dr.Item("TrnDate")
                                .CrDr = TransactionNatureEnum.Credit
                                .TrnType = 3
                                ' Concatenating with "" turns a DBNull value into an empty string
                                ' before it is assigned.
                                .Particulars = Dr.Item("Particulars") & ""
                                .ChequeDate = Dr.Item("TrnDate")
                                .ChequeNumber = IIf(IsDBNull(Dr.Item("ChequeNumber")), 0, Dr.Item("ChequeNumber"))
                                .VoucherType = VoucherTypesEnum.ATMOutClearing
                                .VoucherTakenFrom = ModuleTypesEnum.CTSClearing
                                .OperatorID = Dr.Item("Operator")
                                .EntryNode = Dr.Item("EntryNode")
                                .Authorised = 1
                                .AuthorisationNode = lgAuthoNode
                                .AuthorisationTime = Now
                                .Supervisor = lgSpr
                                .TrnProcessType = TransProcessEnum.Authorisation
                                'Validate before save
                                If .IsValid Then
                                    'Insert the ATM Out Cheque Transaction
                                    lblnIsupdate = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    'Modify the Scroll ID for the ATM Out Cheque Transaction
                                    If lblnIsupdate Then
                                        ' lgScrollId keeps the scroll id of the last successful
                                        ' credit insert. When several rows post, the later legs
                                        ' share the last one, and it stays 0 if none succeeded.
                                        lgScrollId = .ScrollID
                                        RaiseEvent NotifyUser(String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0064"), dblPrimaryAcno, .TrnAuto))

                                    End If
                                End If
                                ' Cleared after every row, whether it posted or not, so the
                                ' previous posting's TrnAuto is not carried into the next row on
                                ' this shared object.
                                .TrnAuto = 0
                            End With
                        End If

                    Next

                    ' The stamped rows are saved even when some of their postings failed
                    ' validation.
                    lblnIsupdate = objDClearing.InsertUpdateRecord(Rs)

                End If

                'GetList of Cr Transactions on the basis of lgScrollId
                Rs = objDClearing.GetRecordsForUpdationDuringAutho(lgBranchId, lgBatchId, dblPrimaryAcno, 0, 1, False)

                If Rs.Rows.Count > 0 Then

                    ' Second group, read with selector arguments (0, 1, False); each row is
                    ' stamped and, on pass, posted as a debit carrying lgScrollId.
                    For Each Dr As DataRow In Rs.Rows
                        Dr.Item("Authorised") = 1
                        Dr.Item("Supervisor") = lgSpr
                        Dr.Item("AuthorisationNode") = lgAuthoNode

                        If intPassRej = TransactionPassRejectEnum.Pass Then
                            'Call the DailyTransactions business class
                            With objDailyTrn
                                .AcNo = Dr.Item("Acno")
                                .BranchCode = lgBranchId
                                .Amount = Dr.Item("Amount")
                                'This will be the same from the debit leg transaction 
                                .ScrollID = lgScrollId
                                .TrnDate = Dr.Item("TrnDate")
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = 3
                                .Particulars = Dr.Item("Particulars") & ""
                                .ChequeDate = Dr.Item("TrnDate")
                                .ChequeNumber = IIf(IsDBNull(Dr.Item("ChequeNumber")), 0, Dr.Item("ChequeNumber"))
                                'Call Find Base Type method of daily transactions
                                AcType = .gBaseType(Dr.Item("Acno"))
                                If AcType = 5 Then
                                    .Accounts.GetRecordAll(Dr.Item("Acno"), Nothing, 0, 0)
                                    .VoucherType = VoucherTypesEnum.SingleDebitPayOrder
                                Else
                                    .VoucherType = VoucherTypesEnum.ATMOutClearing
                                End If
                                .VoucherTakenFrom = ModuleTypesEnum.CTSClearing
                                .OperatorID = Dr.Item("Operator")
                                .EntryNode = Dr.Item("EntryNode")
                                .Authorised = 1
                                .AuthorisationNode = lgAuthoNode
                                .AuthorisationTime = Now
                                .Supervisor = lgSpr
                                .TrnProcessType = TransProcessEnum.Authorisation
                                'Pay Order Cheque
                                Dim blnIsMOFVoucher As Boolean
                                ' IsMOFVoucher overrides the choice above. When the account's
                                ' IsMOF flag is 1, the leg becomes PayorderIssue and the pay-order
                                ' and remittance details are filled from the row, with zero
                                ' commission, the row's operator as both signatories, and this
                                ' branch as the paying branch.
                                blnIsMOFVoucher = IsMOFVoucher(.AcNo)
                                If blnIsMOFVoucher Then
                                    'Change the voucher type to pay order for payorder acnos
                                    .VoucherType = VoucherTypesEnum.PayorderIssue
                                    With objDailyTrn.PayOrderDetails
                                        .Acno = Dr.Item("AcNo")
                                        .TrnDate = Dr.Item("TrnDate")
                                        .BranchCode = lgBranchId
                                        .Favouring = Dr.Item("Particulars") & ""
                                        .AccountParticular = Dr.Item("Particulars") & ""
                                        .Amount = Dr.Item("Amount")
                                        .RemmitterName = gAccountName(Dr.Item("AcNo"))
                                        .Commission = 0
                                        .PaidByBranch = lgBranchId
                                    End With
                                    .RemitDetails.SUBTRCODE = "00"
                                    .PayOrderDetails.InstrumentFrom = 0
                                    .RemitDetails.InstrumentFrom = 0
                                    .RemitDetails.Commission = 0
                                    .RemitDetails.AuthoriseSign1 = Dr.Item("Operator")
                                    .RemitDetails.AuthoriseSign2 = Dr.Item("Operator")
                                    .RemitDetails.PaidByBranch = lgBranchId
                                End If
                                'Validate before save
                                If .IsValid Then

                                    ' The posting's own Boolean is overwritten later by the group
                                    ' save, so it never reaches the return value.
                                    lblnIsupdate = .InsertUpdateRecord(DataUpdateEnum.Insert)

                                    ' When getBankNature returns 10, a CreateCFATransaction record
                                    ' is made in place of the interest handling below, and its
                                    ' Boolean result is ignored.
                                    If getBankNature() = 10 Then
                                        'Create the CFA Transaction 
                                        CreateCFATransaction(dblAcNo, objDailyTrn)
                                    Else
                                        ' For base types 5 and 4, late interest is generated first
                                        ' and silent interest after it. Example: Amount 1000 with
                                        ' decInterest 150 leaves .Amount at 850; with decInterest
                                        ' of 1000 or more the amount stays as it is and the row is
                                        ' marked InValid. The deduction happens after the posting
                                        ' was inserted, so it only changes what the later calls
                                        ' see.
                                        If AcType = 5 Or AcType = 4 Then
                                            'Create the Loan Adv Deposit Transaction
                                            ObjUdailyTrans.BranchCode = .BranchCode
                                            ObjUdailyTrans.AcNo = .AcNo
                                            ObjUdailyTrans.Amount = .Amount
                                            ObjUdailyTrans.TrnDate = .TrnDate
                                            ObjUdailyTrans.CurrencyCode = .CurrencyCode
                                            ObjUdailyTrans.CrDr = .CrDr
                                            ObjUdailyTrans.TrnType = .TrnType
                                            IsSuccess = ObjUdailyTrans.GenerateLateIntVouchers_For_Advance(.TrnDate, .TrnAuto, .AcNo, .Amount, .BranchCode, .TrnDate, .OperatorID, .EntryNode, decInterest, .Amount)
                                            If IsSuccess Then
                                                If decInterest <> 0 Then
                                                    If .Amount > decInterest Then
                                                        .Amount = .Amount - decInterest
                                                    Else
                                                        'Mark this as invalid cause it wpuld have 0 amt to trf to loan
                                                        Dr.Item("InValid") = 1
                                                    End If
                                                End If
                                            End If
                                            'Generate Silent Interest 
                                            If ObjUdailyTrans.Amount <> 0 Then
                                                ' The check above uses ObjUdailyTrans.Amount, which
                                                ' still holds the pre-deduction amount; it is
                                                ' replaced by the deducted .Amount only here.
                                                ObjUdailyTrans.BranchCode = .BranchCode
                                                ObjUdailyTrans.AcNo = .AcNo
                                                ObjUdailyTrans.Amount = .Amount
                                                ObjUdailyTrans.TrnDate = .TrnDate
                                                ObjUdailyTrans.CurrencyCode = .CurrencyCode
                                                ObjUdailyTrans.GenerateSilent_InterestVouchers(.TrnDate, .OperatorID, .EntryNode)
                                            End If
                                        End If
                                    End If
                                    ' Raised for every posting that passed IsValid, whether or not
                                    ' its insert returned True.
                                    RaiseEvent NotifyUser(String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0065"), .AcNo, .TrnAuto))

                                End If
                                .TrnAuto = 0

                            End With 'end with objDailyTrn
                        End If
                        ' In this group the reject marking comes after the pass block rather than
                        ' before it, but the row ends up with the same Status and InValid values.
                        If intPassRej = TransactionPassRejectEnum.Reject Then
                            'Mark all the Records are Rejected and InValid
                            Dr.Item("Status") = 9 'RejectedTransaction
                            Dr.Item("InValid") = 1
                        End If

                    Next

                    lblnIsupdate = objDClearing.InsertUpdateRecord(Rs)


                End If

                'GetList of Cr Transactions on the basis of lgScrollId
                'Common/Collection Transactions 
                Rs = objDClearing.GetRecordsForUpdationDuringAutho(lgBranchId, lgBatchId, dblPrimaryAcno, 1, 1, False)

                ' Third group, read with selector arguments (1, 1, False). Its rows are not posted
                ' one by one; their amounts are summed into dblDrAmount, which starts at 0 for
                ' each call.
                If Rs.Rows.Count > 0 Then

                    For Each rowDTable In Rs.Rows
                        rowDTable.Item("Authorised") = 1
                        rowDTable.Item("Supervisor") = lgSpr
                        rowDTable.Item("AuthorisationNode") = lgAuthoNode
                        ' The sum is built on both pass and reject, though only a pass uses it.
                        ' Example: rows of 100, 250 and 50 give 400.
                        dblDrAmount += rowDTable.Item("Amount") 'Common Credit Leg Accumulated 
                        If intPassRej = TransactionPassRejectEnum.Reject Then
                            'Mark all the Records are Rejected and InValid
                            rowDTable.Item("Status") = 9 'rejectedtransaction
                            rowDTable.Item("InValid") = 1
                        End If
                    Next
                    ' The single summed leg goes to the primary account as a debit with the shared
                    ' scroll id and the first row's date. Its particulars are a message carrying
                    ' the batch number, and the supervisor and authorisation node are used as its
                    ' operator and entry node.
                    If intPassRej = TransactionPassRejectEnum.Pass Then
                        'Generate Common Amt ( Credit Leg ) Transaction
                        With objDailyTrn
                            .AcNo = dblPrimaryAcno
                            'Call Insert Common Cr Transaction for Primary ac...
                            .BranchCode = lgBranchId
                            .Amount = dblDrAmount
                            .ScrollID = lgScrollId
                            .TrnDate = Rs.Rows(0).Item("TrnDate")
                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 3
                            .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0066"), lgBatchId)
                            .ChequeDate = Rs.Rows(0).Item("TrnDate")
                            .VoucherType = VoucherTypesEnum.ATMOutClearing
                            .VoucherTakenFrom = ModuleTypesEnum.CTSClearing
                            .OperatorID = lgSpr
                            .EntryNode = lgAuthoNode
                            .Authorised = 1
                            .AuthorisationNode = lgAuthoNode
                            .AuthorisationTime = Now
                            .Supervisor = lgSpr
                            .TrnProcessType = TransProcessEnum.Authorisation
                            'Validate before save
                            If .IsValid Then

                                lblnIsupdate = .InsertUpdateRecord(DataUpdateEnum.Insert)

                                RaiseEvent NotifyUser(String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0067"), .AcNo, .TrnAuto))
                                ' In this group TrnAuto is cleared only when validation passed,
                                ' not after every attempt.
                                .TrnAuto = 0

                            End If

                        End With
                    End If
                    ' When this group has rows this save runs last, so its result becomes the
                    ' return value.
                    lblnIsupdate = objDClearing.InsertUpdateRecord(Rs)

                End If
            End If

            PassReject = lblnIsupdate

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        Finally
            objDClearing = Nothing
            objDailyTrn = Nothing

            Rs = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Branch-wide list from the data class, passed through unchanged.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Int32) As DataTable

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            objDTrnNormalAscii = New dTrnNormalAscii
            GetListForAuthorisation = objDTrnNormalAscii.GetListForAuthorisation(lgBranchId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        Finally
            objDTrnNormalAscii = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Passes the batch keys to the data class and returns its table unchanged;
    ''' GetValidListForAutho below does the same with the matching valid-list call.
    ''' </summary>
    Public Function GetInValidListForAutho(ByVal lgBranchCode As Int32, ByVal lgBatchId As Int32, ByVal dblPrimAcno As Double) As DataTable

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            objDTrnNormalAscii = New dTrnNormalAscii
            GetInValidListForAutho = objDTrnNormalAscii.GetInValidListForAutho(lgBranchCode, lgBatchId, dblPrimAcno)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInValidListForAutho", gModuleName)
        Finally
            objDTrnNormalAscii = Nothing
        End Try

    End Function

    Public Function GetValidListForAutho(ByVal lgBranchCode As Int32, ByVal lgBatchId As Int32, ByVal dblPrimAcno As Double) As DataTable

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            objDTrnNormalAscii = New dTrnNormalAscii
            GetValidListForAutho = objDTrnNormalAscii.GetValidListForAutho(lgBranchCode, lgBatchId, dblPrimAcno)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForAutho", gModuleName)
        Finally
            objDTrnNormalAscii = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The argument order differs from the other lookups: the primary account comes before the
    ''' batch id, matching the data-class call.
    ''' </summary>
    Public Function GetPrimaryAcRecordForAutho(ByVal lgBranchId As Int32, ByVal dblPrimaryAcno As Double, ByVal lgBatchId As Int32) As DataTable

        Dim objDTrnNormalAscii As dTrnNormalAscii
        Try
            objDTrnNormalAscii = New dTrnNormalAscii
            GetPrimaryAcRecordForAutho = objDTrnNormalAscii.GetPrimaryAcRecordForAutho(lgBranchId, dblPrimaryAcno, lgBatchId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPrimaryAcRecordForAutho", gModuleName)
        Finally
            objDTrnNormalAscii = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Creates one bCFATransactions record for a debit posted in PassReject when either pDrAcNo or
    ''' the posted account is of a borrower type. Each side is looked up in bAccountType by its type
    ''' and currency; a type counts as borrower when BorrowerAcType is non-zero or IsBorrowerType is
    ''' 1. It returns True only when the CFA insert succeeds. When neither side is a borrower type,
    ''' or both lookups fail, it returns the default False without writing anything.
    ''' </summary>
    Private Function CreateCFATransaction(ByVal pDrAcNo As Double, ByVal objDailyTrn As bDailyTransactions) As Boolean

        Dim objAcType As bAccountType
        Dim objCFATrn As bCFATransactions
        Dim blnCreateAtDK As Boolean

        Dim mintReplInsta As Boolean
        Dim blnIsBorrowCreditType As Boolean
        Dim blnISBorrowDebThisType As Boolean

        Try
            'Step 1:Check the Deposit Type of the Cr Ac  and debt Ac from the AcType datbase 
            objAcType = New bAccountType

            If objAcType.GetRecord(gAccountType(pDrAcNo), gAcCurrency(pDrAcNo)) Then
                If objAcType.BorrowerAcType <> 0 Or objAcType.IsBorrowerType = 1 Then
                    blnISBorrowDebThisType = True
                    ' mintReplInsta is True when TotalRenewalPeriodNotMoreThan is 1. The second
                    ' lookup overwrites it when that type is a borrower type, so the posted
                    ' account's setting wins.
                    mintReplInsta = IIf(objAcType.TotalRenewalPeriodNotMoreThan = 1, True, False)
                Else
                    blnISBorrowDebThisType = False
                End If
            End If
            objAcType = Nothing
            objAcType = New bAccountType
            ' The posted account's type and currency come from the daily-transaction object, which
            ' still holds the debit leg just inserted.
            If objAcType.GetRecord(objDailyTrn.AcType, objDailyTrn.CurrencyCode) Then

                If objAcType.BorrowerAcType <> 0 Or objAcType.IsBorrowerType = 1 Then
                    blnIsBorrowCreditType = True
                    mintReplInsta = IIf(objAcType.TotalRenewalPeriodNotMoreThan = 1, True, False)
                Else
                    blnIsBorrowCreditType = False
                End If

            End If
            'If both are not borrowing accounts Return 
            If blnIsBorrowCreditType = False And blnISBorrowDebThisType = False Then
                Exit Function
            End If

            objCFATrn = New bCFATransactions
            With objCFATrn
                'Populate then 
                'IF Only CR Type
                .TrnDate = objDailyTrn.TrnDate
                .BranchCode = objDailyTrn.BranchCode
                ' blnCreateAtDK decides which CFA fields carry the two account numbers, and below
                ' it also sets IsBorrowingTrn and decides where BalanceInstAmt is filled.
                If blnCreateAtDK = False Then
                    .AcNo = objDailyTrn.AcNo
                    .BorrowerAcNo = 0
                    .RBIAcNo = 0
                    .CurrentAcNo = pDrAcNo
                Else
                    .AcNo = 0
                    .BorrowerAcNo = objDailyTrn.AcNo
                    .RBIAcNo = pDrAcNo
                End If
                .TrnAmount = objDailyTrn.Amount
                .Particulars = objDailyTrn.Particulars
                .ChqNo = 0
                .ChqDate = objDailyTrn.ChequeDate
                .DrawalNo = objDailyTrn.TokenID             'Monthly Ac No for CFA
                .DemandNoteNo = ""
                .Status = 0
                .Authorised = 0
                .TrnType = objDailyTrn.TrnType
                .EntryNode = objDailyTrn.EntryNode
                .Opr = objDailyTrn.OperatorID
                .IsBorrowingTrn = IIf(blnCreateAtDK, 1, 0)
                ' RepayGenerete is set to 0 only when mintReplInsta is True; otherwise it keeps
                ' whatever value the new object starts with.
                If mintReplInsta Then .RepayGenerete = 0
                ' The direction follows which side is the borrower. A borrower pDrAcNo gives a
                ' credit, and since it is checked first it wins when both sides are borrowers;
                ' otherwise a borrower posted account gives a debit.
                If blnISBorrowDebThisType Then
                    .CRDR = TransactionNatureEnum.Credit
                    If Not blnCreateAtDK Then .BalanceInstAmt = .TrnAmount
                ElseIf blnIsBorrowCreditType Then
                    .CRDR = TransactionNatureEnum.Debit
                    If blnCreateAtDK Then .BalanceInstAmt = .TrnAmount
                End If

                .Spr = objDailyTrn.Supervisor
                .Authonode = objDailyTrn.AuthorisationNode
                ' DailyAuto links this record to the daily posting through its TrnAuto, which is
                ' only available because this runs after the insert and before PassReject clears
                ' TrnAuto.
                .DailyAuto = objDailyTrn.TrnAuto
                .TDBatchNumber = objDailyTrn.TDBatchNumber
                .LetterDate = System.DBNull.Value
                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    CreateCFATransaction = True
                Else
                    CreateCFATransaction = False
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateCFATransaction", gModuleName)
        Finally
            objCFATrn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks the account up in bAccounts and returns True only when the record is found and its
    ''' IsMOF flag is 1; a missing account or any other flag value returns the default False.
    ''' </summary>
    Private Function IsMOFVoucher(ByVal pAcno As Double) As Boolean
        Dim objAcHODetails As bAccounts
        Try
            objAcHODetails = New bAccounts
            With objAcHODetails
                If .GetRecord(pAcno, Nothing, 0, 0, True, True) Then
                    If .IsMOF = 1 Then
                        IsMOFVoucher = True
                        Exit Function
                    End If
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsMOFVoucher", gModuleName)
        Finally
            objAcHODetails = Nothing
        End Try

    End Function

End Class
