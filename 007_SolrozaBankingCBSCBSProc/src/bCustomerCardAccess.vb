' Loads, saves and authorises one customer card access record, kept as row 0 of a DataTable from
' dCustomerCardAccess and mirrored into private fields. GetRecord or GetRecordByNewCardReqAuto
' fill the table and copy row 0 into the fields. Callers then change the properties and call
' InsertUpdateRecord, which writes the fields back into the row and hands the table to the data
' layer. When an update targets a record whose Authorised value is 2, each changed column is first
' logged to change history under a new batch number. Pass and Reject reload a record by card and
' account and stamp the supervisor columns. For records at Authorised 2 they also update the
' record's correction batch, and Reject first restores the logged old values.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions


Public Class bCustomerCardAccess
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every handler so a wrapped exception names this class along
    ''' with the failing method.
    ''' </summary>
    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bCustomerCardAccess"

#Region " Property declarations "

    '000 Automatic generated integer
    '004 Origin branch code
    '008 Record date in YYYYMMDD format
    '012 Card Number
    '016 Account Number
    '020 New Account added by Customer
    '024 Option for adding OARs
    '026 Withdrawals Allowed
    '027 Deposits Allowed
    '028 Inquiries Allowed
    '029 Payments To Allowed
    '030 Payments From Allowed
    '031 Transfers To Allowed
    '032 Transfers From Allowed
    '033 Purchases Allowed
    '034 Third party payment Allowed
    '035 Account Control Level
    '036 Account Control Type
    '040 Account Full Description for Interfaces
    '064 Event Code
    '068 Filler
    '936 Operator
    '940 Entry Node
    '944 Entry Date
    '952 Status
    '954 Authorised
    '956 Supervisor
    '960 Authorisation Node
    '964 Authorisation Date


    'Pointers-Holds the current record pointers
    Private mvarAuto As Integer             '000 Automatic generated integer
    Private mvarBranchCode As Integer       '004 Origin branch code
    Private mvarRecordDate As Date          '008 Record date in YYYYMMDD format
    ''' <summary>
    ''' Card numbers are Decimal and account numbers Double, matching GetRecord's parameters. Pass
    ''' and Reject take both as Integer and widen them, so they only reach values inside the Integer
    ''' range.
    ''' </summary>
    Private mvarCardNumber As Decimal       '012 Card Number
    Private mvarAcNo As Double              '016 Account Number
    Private mvarNewAccount As Double        '020 New Account added by Customer
    Private mvarOARType As String           '024 Option for adding OARs
    Private mvarWithdrawals As String       '026 Withdrawals Allowed
    Private mvarDeposits As String          '027 Deposits Allowed
    Private mvarInquiries As String         '028 Inquiries Allowed
    Private mvarPaymentsTo As String        '029 Payments To Allowed
    Private mvarPaymentsFrom As String      '030 Payments From Allowed
    Private mvarTransfersTo As String       '031 Transfers To Allowed
    Private mvarTransfersFrom As String     '032 Transfers From Allowed
    Private mvarPurchases As String         '033 Purchases Allowed
    Private mvarThirdPartyPaymt As String   '034 Third party payment Allowed
    Private mvarAccountLevel As String      '035 Account Control Level
    Private mvarAccountType As String       '036 Account Control Type
    Private mvarAccountDescr As String      '040 Account Full Description for Interfaces
    Private mvarEventCode As Integer        '064 Event Code
    Private mvarFiller As String            '068 Filler
    Private mvarOperator As Integer         '936 Operator
    Private mvarEntryNode As Integer        '940 Entry Node
    Private mvarEntrytime As Date           '944 Entry Date
    ''' <summary>
    ''' Status and Authorised are Short. Pass and Reject branch on Authorised = 2, and Reject writes
    ''' Status 9 for records not at that value.
    ''' </summary>
    Private mvarStatus As Short             '952 Status
    Private mvarAuthorised As Short         '954 Authorised
    Private mvarSupervisor As Integer       '956 Supervisor
    Private mvarAuthoNode As Integer        '960 Authorisation Node
    Private mvarAuthorisetime As Date       '964 Authorisation Date

    ''' <summary>
    ''' This field has no entry in the offset list above, but it is handled like the other columns.
    ''' It is loaded and saved, logged by RecordChanges, and used as the lookup key of
    ''' GetRecordByNewCardReqAuto.
    ''' </summary>
    Private mvarNewCardReqAuto As Integer

    ''' <summary>
    ''' Public so callers can read the batch number afterward. RecordChanges sets it to a fresh
    ''' running number, while Pass and Reject set it to the batch the data layer returns for the
    ''' record's branch and Auto key.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Set to True by Pass, and blnReject by Reject, once the record is found; neither flag is
    ''' reset anywhere in this class.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    ''' <summary>
    ''' Current record table; only row 0 is read or written. Every GetRecord call replaces it, even
    ''' when the lookup finds nothing, so a failed lookup drops the previously loaded row while the
    ''' fields keep their old values.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Each property below only reads or writes its backing field, with no checks. Nothing reaches
    ''' the table until InsertUpdateRecord copies the fields into rsMain through FillRs.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
    Public Property RecordDate() As Date
        Get
            RecordDate = mvarRecordDate
        End Get
        Set(ByVal Value As Date)
            mvarRecordDate = Value
        End Set
    End Property
    Public Property CardNumber() As Decimal
        Get
            CardNumber = mvarCardNumber
        End Get
        Set(ByVal Value As Decimal)
            mvarCardNumber = Value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Public Property NewAccount() As Double
        Get
            NewAccount = mvarNewAccount
        End Get
        Set(ByVal Value As Double)
            mvarNewAccount = Value
        End Set
    End Property
    Public Property OARType() As String
        Get
            OARType = mvarOARType
        End Get
        Set(ByVal Value As String)
            mvarOARType = Value
        End Set
    End Property
    Public Property Withdrawals() As String
        Get
            Withdrawals = mvarWithdrawals
        End Get
        Set(ByVal Value As String)
            mvarWithdrawals = Value
        End Set
    End Property
    Public Property Deposits() As String
        Get
            Deposits = mvarDeposits
        End Get
        Set(ByVal Value As String)
            mvarDeposits = Value
        End Set
    End Property
    Public Property Inquiries() As String
        Get
            Inquiries = mvarInquiries
        End Get
        Set(ByVal Value As String)
            mvarInquiries = Value
        End Set
    End Property
    Public Property PaymentsTo() As String
        Get
            PaymentsTo = mvarPaymentsTo
        End Get
        Set(ByVal Value As String)
            mvarPaymentsTo = Value
        End Set
    End Property
    Public Property PaymentsFrom() As String
        Get
            PaymentsFrom = mvarPaymentsFrom
        End Get
        Set(ByVal Value As String)
            mvarPaymentsFrom = Value
        End Set
    End Property
    Public Property TransfersTo() As String
        Get
            TransfersTo = mvarTransfersTo
        End Get
        Set(ByVal Value As String)
            mvarTransfersTo = Value
        End Set
    End Property
    Public Property TransfersFrom() As String
        Get
            TransfersFrom = mvarTransfersFrom
        End Get
        Set(ByVal Value As String)
            mvarTransfersFrom = Value
        End Set
    End Property
    Public Property Purchases() As String
        Get
            Purchases = mvarPurchases
        End Get
        Set(ByVal Value As String)
            mvarPurchases = Value
        End Set
    End Property
    Public Property ThirdPartyPaymt() As String
        Get
            ThirdPartyPaymt = mvarThirdPartyPaymt
        End Get
        Set(ByVal Value As String)
            mvarThirdPartyPaymt = Value
        End Set
    End Property
    Public Property AccountLevel() As String
        Get
            AccountLevel = mvarAccountLevel
        End Get
        Set(ByVal Value As String)
            mvarAccountLevel = Value
        End Set
    End Property
    Public Property AccountType() As String
        Get
            AccountType = mvarAccountType
        End Get
        Set(ByVal Value As String)
            mvarAccountType = Value
        End Set
    End Property
    Public Property AccountDescr() As String
        Get
            AccountDescr = mvarAccountDescr
        End Get
        Set(ByVal Value As String)
            mvarAccountDescr = Value
        End Set
    End Property
    Public Property EventCode() As Integer
        Get
            EventCode = mvarEventCode
        End Get
        Set(ByVal Value As Integer)
            mvarEventCode = Value
        End Set
    End Property
    Public Property Filler() As String
        Get
            Filler = mvarFiller
        End Get
        Set(ByVal Value As String)
            mvarFiller = Value
        End Set
    End Property
    ''' <summary>
    ''' The backing column is named Operator in FillProperties and FillRs, but RecordChanges logs
    ''' changes to it under the name OperatorId.
    ''' </summary>
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property Entrytime() As Date
        Get
            Entrytime = mvarEntrytime
        End Get
        Set(ByVal Value As Date)
            mvarEntrytime = Value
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
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property
    Public Property Authorisetime() As Date
        Get
            Authorisetime = mvarAuthorisetime
        End Get
        Set(ByVal Value As Date)
            mvarAuthorisetime = Value
        End Set
    End Property

    Public Property NewCardReqAuto() As Integer
        Get
            Return mvarNewCardReqAuto
        End Get
        Set(ByVal value As Integer)
            mvarNewCardReqAuto = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields, turning DBNull into 0 for numbers and "" for
    ''' strings, so after a load a field of 0 or "" may stand for either. rsMain must hold at least
    ''' one row, which the lookup methods check before calling. The assignments use late-bound
    ''' conversion from Object, so a missing column or a value that will not fit the field type
    ''' throws and is wrapped.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                ' IIf evaluates both branches, so each column is read even when it holds DBNull;
                ' reading a DBNull item does not throw. Example: a DBNull Withdrawals column gives
                ' mvarWithdrawals = "", and FillRs later writes "" back as DBNull, so the null
                ' survives the round trip.
                mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                mvarBranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                ' Dates go through GetDateFromDB instead of the IIf pattern, so their null
                ' handling is whatever that helper does.
                mvarRecordDate = GetDateFromDB(.Rows(0).Item("RecordDate"))
                mvarCardNumber = IIf(IsDBNull(.Rows(0).Item("CardNumber")), 0, .Rows(0).Item("CardNumber"))
                mvarAcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                mvarNewAccount = IIf(IsDBNull(.Rows(0).Item("NewAccount")), 0, .Rows(0).Item("NewAccount"))
                mvarOARType = IIf(IsDBNull(.Rows(0).Item("OARType")), "", .Rows(0).Item("OARType"))
                mvarWithdrawals = IIf(IsDBNull(.Rows(0).Item("Withdrawals")), "", .Rows(0).Item("Withdrawals"))
                mvarDeposits = IIf(IsDBNull(.Rows(0).Item("Deposits")), "", .Rows(0).Item("Deposits"))
                mvarInquiries = IIf(IsDBNull(.Rows(0).Item("Inquiries")), "", .Rows(0).Item("Inquiries"))
                mvarPaymentsTo = IIf(IsDBNull(.Rows(0).Item("PaymentsTo")), "", .Rows(0).Item("PaymentsTo"))
                mvarPaymentsFrom = IIf(IsDBNull(.Rows(0).Item("PaymentsFrom")), "", .Rows(0).Item("PaymentsFrom"))
                mvarTransfersTo = IIf(IsDBNull(.Rows(0).Item("TransfersTo")), "", .Rows(0).Item("TransfersTo"))
                mvarTransfersFrom = IIf(IsDBNull(.Rows(0).Item("TransfersFrom")), "", .Rows(0).Item("TransfersFrom"))
                mvarPurchases = IIf(IsDBNull(.Rows(0).Item("Purchases")), "", .Rows(0).Item("Purchases"))
                mvarThirdPartyPaymt = IIf(IsDBNull(.Rows(0).Item("ThirdPartyPaymt")), "", .Rows(0).Item("ThirdPartyPaymt"))
                mvarAccountLevel = IIf(IsDBNull(.Rows(0).Item("AccountLevel")), "", .Rows(0).Item("AccountLevel"))
                mvarAccountType = IIf(IsDBNull(.Rows(0).Item("AccountType")), "", .Rows(0).Item("AccountType"))
                mvarAccountDescr = IIf(IsDBNull(.Rows(0).Item("AccountDescr")), "", .Rows(0).Item("AccountDescr"))
                mvarEventCode = IIf(IsDBNull(.Rows(0).Item("EventCode")), 0, .Rows(0).Item("EventCode"))
                mvarFiller = IIf(IsDBNull(.Rows(0).Item("Filler")), "", .Rows(0).Item("Filler"))
                mvarOperator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                mvarEntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                mvarEntrytime = GetDateFromDB(.Rows(0).Item("Entrytime"))
                mvarStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                mvarAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                mvarSupervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                mvarAuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
                mvarAuthorisetime = GetDateFromDB(.Rows(0).Item("Authorisetime"))
                mvarNewCardReqAuto = IIf(IsDBNull(.Rows(0).Item("NewCardReqAuto")), 0, .Rows(0).Item("NewCardReqAuto"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the fields back into row 0 of rsMain. Zero numbers and empty strings are written
    ''' as DBNull, so a stored 0 or "" cannot be told apart from null. Row 0 must already exist,
    ''' or the call throws and is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = IIf(mvarAuto = 0, DBNull.Value, mvarAuto)
                .Rows(0).Item("BranchCode") = IIf(mvarBranchCode = 0, DBNull.Value, mvarBranchCode)
                ' Dates are written from the RecordDate, Entrytime and Authorisetime properties,
                ' which return the same values as the fields; conversion is left to GetDateForDB.
                .Rows(0).Item("RecordDate") = GetDateForDB(RecordDate)
                .Rows(0).Item("CardNumber") = IIf(mvarCardNumber = 0, DBNull.Value, mvarCardNumber)
                .Rows(0).Item("AcNo") = IIf(mvarAcNo = 0, DBNull.Value, mvarAcNo)
                .Rows(0).Item("NewAccount") = IIf(mvarNewAccount = 0, DBNull.Value, mvarNewAccount)
                .Rows(0).Item("OARType") = IIf(mvarOARType = "", DBNull.Value, mvarOARType)
                .Rows(0).Item("Withdrawals") = IIf(mvarWithdrawals = "", DBNull.Value, mvarWithdrawals)
                .Rows(0).Item("Deposits") = IIf(mvarDeposits = "", DBNull.Value, mvarDeposits)
                .Rows(0).Item("Inquiries") = IIf(mvarInquiries = "", DBNull.Value, mvarInquiries)
                .Rows(0).Item("PaymentsTo") = IIf(mvarPaymentsTo = "", DBNull.Value, mvarPaymentsTo)
                .Rows(0).Item("PaymentsFrom") = IIf(mvarPaymentsFrom = "", DBNull.Value, mvarPaymentsFrom)
                .Rows(0).Item("TransfersTo") = IIf(mvarTransfersTo = "", DBNull.Value, mvarTransfersTo)
                .Rows(0).Item("TransfersFrom") = IIf(mvarTransfersFrom = "", DBNull.Value, mvarTransfersFrom)
                .Rows(0).Item("Purchases") = IIf(mvarPurchases = "", DBNull.Value, mvarPurchases)
                .Rows(0).Item("ThirdPartyPaymt") = IIf(mvarThirdPartyPaymt = "", DBNull.Value, mvarThirdPartyPaymt)
                .Rows(0).Item("AccountLevel") = IIf(mvarAccountLevel = "", DBNull.Value, mvarAccountLevel)
                .Rows(0).Item("AccountType") = IIf(mvarAccountType = "", DBNull.Value, mvarAccountType)
                .Rows(0).Item("AccountDescr") = IIf(mvarAccountDescr = "", DBNull.Value, mvarAccountDescr)
                .Rows(0).Item("EventCode") = IIf(mvarEventCode = 0, DBNull.Value, mvarEventCode)
                .Rows(0).Item("Filler") = IIf(mvarFiller = "", DBNull.Value, mvarFiller)
                .Rows(0).Item("Operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
                .Rows(0).Item("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
                .Rows(0).Item("Entrytime") = GetDateForDB(Entrytime)
                ' A Short of 0 is stored as DBNull and FillProperties reads it back as 0. A row
                ' with no Authorised value therefore fails the Authorised = 2 tests in
                ' InsertUpdateRecord, Pass and Reject.
                .Rows(0).Item("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
                .Rows(0).Item("Authorised") = IIf(mvarAuthorised = 0, DBNull.Value, mvarAuthorised)
                .Rows(0).Item("Supervisor") = IIf(mvarSupervisor = 0, DBNull.Value, mvarSupervisor)
                .Rows(0).Item("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
                .Rows(0).Item("Authorisetime") = GetDateForDB(Authorisetime)
                .Rows(0).Item("NewCardReqAuto") = IIf(mvarNewCardReqAuto = 0, DBNull.Value, mvarNewCardReqAuto)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a record by card and account number and, when a row comes back, copies it into the
    ''' fields and returns True. With no row the function returns its default False.
    ''' InsertUpdateRecord calls it with -1, -1 and relies on the returned table to add a row to.
    ''' </summary>
    Public Function GetRecord(ByVal pCardNo As Decimal, ByVal pAcNo As Double) As Boolean
        Try
            Dim objData As New dCustomerCardAccess
            rsMain = objData.GetRecord(pCardNo, pAcNo)
            ' A Nothing result and an empty table both count as not found, and FillProperties is
            ' skipped.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Same flow as GetRecord but keyed on NewCardReqAuto; a miss also replaces rsMain and returns
    ''' False.
    ''' </summary>
    Public Function GetRecordByNewCardReqAuto(ByVal pNewCardReqAuto As Integer) As Boolean
        Try
            Dim objData As New dCustomerCardAccess
            rsMain = objData.GetRecordByNewCardReqAuto(pNewCardReqAuto)
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByNewCardReqAuto = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByNewCardReqAuto", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Saves the fields as a new row (Insert) or over the loaded row (Update) and returns the data
    ''' layer's result. For Update the caller must first load the record so that row 0 holds the
    ''' stored values. If rsMain is Nothing, the -1, -1 load runs instead, and unless it returns a
    ''' row FillRs throws on the missing row 0. UpdateMode is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lRes As Boolean
        Dim objData As dCustomerCardAccess
        Try
            objData = New dCustomerCardAccess
            ' The new DataTable is replaced right away by GetRecord(-1, -1). If a record with card
            ' -1 and account -1 came back, FillProperties would overwrite the caller's field
            ' values before they are saved.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(-1, -1)
            End If
            ' When the -1, -1 load returned no rows, the row added here is the only one, so FillRs
            ' fills it as row 0.
            If UpdateMode = DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow)
            ' RecordChanges must run before FillRs, because it compares row 0, still holding the
            ' stored values, with the properties; after FillRs they would match. Its True or False
            ' result is ignored. Example: AcNo stored as 1001 with the property set to 1002 logs
            ' one change, old 1001 and new 1002, under a fresh batch number.
            If UpdateMode = DataUpdateEnum.Update AndAlso Authorised = 2 Then RecordChanges(UpdateMode)
            FillRs()

            lRes = objData.InsertUpdateRecord(rsMain)
            ' Reloads the fields from the table the data layer just received, so any values it
            ' wrote into row 0 during the save show up in the properties.
            FillProperties()
            Return lRes
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Passes branch and date range straight to the data layer and returns its result untouched;
    ''' rsMain and the fields are not involved.
    ''' </summary>
    Public Function GetListForFileGenerate(ByVal pBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date) As Object
        Dim objData As dCustomerCardAccess
        Try
            Dim lrsRes As Object
            objData = New dCustomerCardAccess
            lrsRes = objData.GetListForFileGenerate(pBranchCode, pFromDate, pToDate)
            Return lrsRes
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForFileGenerate", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises the record found by card and account. If it is at Authorised = 2, its correction
    ''' batch is looked up and updated first. Then four authorisation columns are written into row 0
    ''' and the table is saved. Returns its default False, without saving, when no record is found.
    ''' </summary>
    Public Function Pass(ByVal pCardNo As Integer, ByVal pAcNo As Integer, ByVal pSpr As Integer, ByVal pNode As Integer) As Boolean
        Try
            Dim objData As New dCustomerCardAccess
            If GetRecord(pCardNo, pAcNo) Then
                blnPass = True
                If Me.Authorised = 2 Then
                    Dim objJournal As New dChangeHistory
                    ' The batch number comes from the data layer for this branch and Auto key
                    ' rather than from RecordChanges, and it replaces any iBatchID set earlier.
                    iBatchID = objData.GetCorrectionBatchId(BranchCode, Auto)
                    objJournal.UpdateCorrectionBatch(iBatchID, BranchCode, pSpr, "", False)
                End If
                ' These four columns go into rsMain directly instead of through FillRs, so no
                ' other column changes, but the fields still hold the pre-authorisation values
                ' afterward. Now is the machine clock, unlike the working date RecordChanges logs.
                rsMain.Rows(0).Item("Authorised") = 1
                rsMain.Rows(0).Item("Supervisor") = pSpr
                rsMain.Rows(0).Item("AuthoNode") = pNode
                rsMain.Rows(0).Item("Authorisetime") = Now
                Return (objData.InsertUpdateRecord(rsMain))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Rejects the record found by card and account. At Authorised = 2, ReverseOldValues restores
    ''' the logged old values and saves, the correction batch is updated, and the row is saved
    ''' again. Otherwise Status is set to 9. In both cases the authorisation columns are then
    ''' stamped and the row saved, and that last save's result is returned. Returns False when no
    ''' record is found.
    ''' </summary>
    Public Function Reject(ByVal pCardNo As Integer, ByVal pAcNo As Integer, ByVal pSpr As Integer, ByVal pNode As Integer) As Boolean
        Try
            Dim lResult As Boolean
            Dim objData As New dCustomerCardAccess
            If GetRecord(pCardNo, pAcNo) Then
                blnReject = True
                If Me.Authorised = 2 Then
                    Dim objJournal As New dChangeHistory
                    iBatchID = objData.GetCorrectionBatchId(BranchCode, Auto)
                    ' ReverseOldValues returns True whenever it finishes without throwing, so the
                    ' batch update here runs on every normal path.
                    If ReverseOldValues(iBatchID, BranchCode, Auto, pSpr) Then
                        objJournal = New dChangeHistory
                        objJournal.UpdateCorrectionBatch(iBatchID, BranchCode, pSpr, "", False)
                    End If
                    ' This result is overwritten by the save below, so only the final save decides
                    ' what Reject returns.
                    lResult = objData.InsertUpdateRecord(rsMain)
                Else
                    ' Status 9 is written only for records not at Authorised = 2. A record at that
                    ' value keeps whatever Status ReverseOldValues left in row 0.
                    rsMain.Rows(0).Item("Status") = 9
                End If
                rsMain.Rows(0).Item("Authorised") = 1
                rsMain.Rows(0).Item("Supervisor") = pSpr
                rsMain.Rows(0).Item("AuthoNode") = pNode
                rsMain.Rows(0).Item("Authorisetime") = Now
                lResult = objData.InsertUpdateRecord(rsMain)
            End If
            Return lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes the old values of one change-history batch back into row 0 and saves the table. For
    ''' each history row of the batch for this branch and Auto number, it finds the rsMain column
    ''' with the matching field code and copies OldValue into it. Returns True on any normal exit,
    ''' including when rsMain or the history list is empty. Field codes are looked up once per
    ''' column per history row: with 3 history rows and a 30-column table that is up to 90
    ''' GetFieldCode calls.
    ''' </summary>
    Private Function ReverseOldValues(ByVal pBatchNo As Integer,
                                      ByVal pBranchId As Integer,
                                      ByVal pAutoNo As Integer,
                                      ByVal pSpr As Integer) As Boolean
        Dim objChangeHistory As dChangeHistory
        Dim lrsTemp As DataTable
        Try
            Dim lByte As Short
            Dim lbytFieldCode As Short
            Dim lRow As DataRow  'this is used to hold one row at a time
            Dim objData As dCustomerCardAccess
            ReverseOldValues = True
            objChangeHistory = New dChangeHistory
            Dim lbytCorrectionType As Short
            ' The table code limits the history lookup to entries logged for CustomerCardAccess.
            lbytCorrectionType = objChangeHistory.GetTableCode("CustomerCardAccess")
            objData = New dCustomerCardAccess
            lrsTemp = objChangeHistory.GetListByBatchId(pBatchNo, pBranchId, pAutoNo, Nothing, lbytCorrectionType, "")
            If rsMain.Rows.Count <> 0 Then
                If lrsTemp.Rows.Count <> 0 Then
                    For Each lRow In lrsTemp.Rows
                        For lByte = 0 To rsMain.Columns.Count - 1
                            lbytFieldCode = objChangeHistory.GetFieldCode("CustomerCardAccess", rsMain.Columns(lByte).ColumnName)
                            ' Exit For stops at the first matching column, and a history row whose
                            ' FieldCode matches no column changes nothing. If two rows carry the
                            ' same FieldCode, the later one in the list wins.
                            If lbytFieldCode = lRow("FieldCode") Then
                                ' An OldValue that cannot be converted to the column's type makes
                                ' this assignment throw, and the error is wrapped like any other
                                ' failure.
                                rsMain.Rows(0).Item(lByte) = lRow.Item("OldValue")
                                Exit For
                            End If
                        Next
                    Next
                End If
                ' The save runs even when no history row matched, so Reject's later saves are not
                ' the first write of the row.
                If objData.InsertUpdateRecord(rsMain) Then
                    ReverseOldValues = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldValues", gModuleName)
        Finally
            objChangeHistory = Nothing
            lrsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Logs each difference between row 0 of rsMain, which holds the stored values, and the current
    ''' properties to change history. All entries share one new batch number and are stamped with
    ''' the branch working date and OperatorId. Returns True if at least one compared column
    ''' differed. Auto, BranchCode, Authorised, Supervisor, AuthoNode and Authorisetime are not
    ''' compared.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objChangeHistory As bChangeHistory
        Dim objRunningNumber As bRunningNumbers
        RecordChanges = False
        Try
            Dim lTableName As String
            Dim lnow As Object

            lnow = FetchWorkingDate(BranchCode)
            ' Inserts have no stored row to compare, so nothing is logged; the working date is
            ' still fetched before this check.
            If UpdateMode = DataUpdateEnum.Insert Then Return True
            ' The variable is local and starts as Nothing, so a new bChangeHistory is created on
            ' every call.
            If objChangeHistory Is Nothing Then objChangeHistory = New bChangeHistory
            objRunningNumber = New bRunningNumbers
            ' A batch number is taken even when no column turns out to differ, and it replaces any
            ' iBatchID set earlier by Pass or Reject.
            iBatchID = objRunningNumber.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                lTableName = "CustomerCardAccess"
                If .Rows(0).Item("RecordDate") <> RecordDate Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "RecordDate", .Rows(0).Item("RecordDate"), "Old RecordDate:" & .Rows(0).Item("RecordDate"), RecordDate, "New RecordDate:" & RecordDate, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' Numeric columns go through Val(value & ""), so a DBNull column reads as 0 and
                ' matches a property loaded as 0. Example: CardNumber stored as 4000 with the
                ' property at 4001 logs old 4000, the text "Old CardNumber:4000", and new 4001.
                If Val(.Rows(0).Item("CardNumber") & "") <> CardNumber Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "CardNumber", .Rows(0).Item("CardNumber"), "Old CardNumber:" & .Rows(0).Item("CardNumber"), CardNumber, "New CardNumber:" & CardNumber, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If Val(.Rows(0).Item("AcNo") & "") <> AcNo Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "AcNo", .Rows(0).Item("AcNo"), "Old AcNo:" & .Rows(0).Item("AcNo"), AcNo, "New AcNo:" & AcNo, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If Val(.Rows(0).Item("NewAccount") & "") <> NewAccount Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "NewAccount", .Rows(0).Item("NewAccount"), "Old NewAccount:" & .Rows(0).Item("NewAccount"), NewAccount, "New NewAccount:" & NewAccount, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' String and date columns are compared without the Val wrapper, so the comparison
                ' sees the raw column value, DBNull included.
                If .Rows(0).Item("OARType") <> OARType Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "OARType", .Rows(0).Item("OARType"), "Old OARType:" & .Rows(0).Item("OARType"), OARType, "New OARType:" & OARType, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("Withdrawals") <> Withdrawals Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "Withdrawals", .Rows(0).Item("Withdrawals"), "Old Withdrawals:" & .Rows(0).Item("Withdrawals"), Withdrawals, "New Withdrawals:" & Withdrawals, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("Deposits") <> Deposits Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "Deposits", .Rows(0).Item("Deposits"), "Old Deposits:" & .Rows(0).Item("Deposits"), Deposits, "New Deposits:" & Deposits, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("Inquiries") <> Inquiries Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "Inquiries", .Rows(0).Item("Inquiries"), "Old Inquiries:" & .Rows(0).Item("Inquiries"), Inquiries, "New Inquiries:" & Inquiries, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("PaymentsTo") <> PaymentsTo Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "PaymentsTo", .Rows(0).Item("PaymentsTo"), "Old PaymentsTo:" & .Rows(0).Item("PaymentsTo"), PaymentsTo, "New PaymentsTo:" & PaymentsTo, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("PaymentsFrom") <> PaymentsFrom Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "PaymentsFrom", .Rows(0).Item("PaymentsFrom"), "Old PaymentsFrom:" & .Rows(0).Item("PaymentsFrom"), PaymentsFrom, "New PaymentsFrom:" & PaymentsFrom, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("TransfersTo") <> TransfersTo Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "TransfersTo", .Rows(0).Item("TransfersTo"), "Old TransfersTo:" & .Rows(0).Item("TransfersTo"), TransfersTo, "New TransfersTo:" & TransfersTo, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("TransfersFrom") <> TransfersFrom Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "TransfersFrom", .Rows(0).Item("TransfersFrom"), "Old TransfersFrom:" & .Rows(0).Item("TransfersFrom"), TransfersFrom, "New TransfersFrom:" & TransfersFrom, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("Purchases") <> Purchases Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "Purchases", .Rows(0).Item("Purchases"), "Old Purchases:" & .Rows(0).Item("Purchases"), Purchases, "New Purchases:" & Purchases, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("ThirdPartyPaymt") <> ThirdPartyPaymt Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "ThirdPartyPaymt", .Rows(0).Item("ThirdPartyPaymt"), "Old ThirdPartyPaymt:" & .Rows(0).Item("ThirdPartyPaymt"), ThirdPartyPaymt, "New ThirdPartyPaymt:" & ThirdPartyPaymt, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("AccountLevel") <> AccountLevel Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "AccountLevel", .Rows(0).Item("AccountLevel"), "Old AccountLevel:" & .Rows(0).Item("AccountLevel"), AccountLevel, "New AccountLevel:" & AccountLevel, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("AccountType") <> AccountType Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "AccountType", .Rows(0).Item("AccountType"), "Old AccountType:" & .Rows(0).Item("AccountType"), AccountType, "New AccountType:" & AccountType, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("AccountDescr") <> AccountDescr Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "AccountDescr", .Rows(0).Item("AccountDescr"), "Old AccountDescr:" & .Rows(0).Item("AccountDescr"), AccountDescr, "New AccountDescr:" & AccountDescr, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If Val(.Rows(0).Item("EventCode") & "") <> EventCode Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "EventCode", .Rows(0).Item("EventCode"), "Old EventCode:" & .Rows(0).Item("EventCode"), EventCode, "New EventCode:" & EventCode, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("Filler") <> Filler Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "Filler", .Rows(0).Item("Filler"), "Old Filler:" & .Rows(0).Item("Filler"), Filler, "New Filler:" & Filler, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' The column is Operator but the entry is logged as OperatorId, while
                ' ReverseOldValues looks up field codes by column name and so asks for Operator.
                If Val(.Rows(0).Item("Operator") & "") <> OperatorId Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "OperatorId", .Rows(0).Item("Operator"), "Old OperatorId:" & .Rows(0).Item("Operator"), OperatorId, "New OperatorId:" & OperatorId, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If Val(.Rows(0).Item("EntryNode") & "") <> EntryNode Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "EntryNode", .Rows(0).Item("EntryNode"), "Old EntryNode:" & .Rows(0).Item("EntryNode"), EntryNode, "New EntryNode:" & EntryNode, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If .Rows(0).Item("Entrytime") <> Entrytime Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "Entrytime", .Rows(0).Item("Entrytime"), "Old Entrytime:" & .Rows(0).Item("Entrytime"), Entrytime, "New Entrytime:" & Entrytime, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If Val(.Rows(0).Item("NewCardReqAuto") & "") <> NewCardReqAuto Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "NewCardReqAuto", .Rows(0).Item("NewCardReqAuto"), "Old NewCardReqAuto:" & .Rows(0).Item("NewCardReqAuto"), NewCardReqAuto, "New NewCardReqAuto:" & NewCardReqAuto, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' Status is compared like the other numeric columns, so a caller's change to
                ' Status is logged in the same batch as the others.
                If Val(.Rows(0).Item("status") & "") <> Status Then
                    objChangeHistory.AddChanges(BranchCode, iBatchID, lTableName, "Status", .Rows(0).Item("Status"), "Old Status:" & .Rows(0).Item("Status"), Status, "New Status:" & Status, Auto, 0, lnow, OperatorId, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            objRunningNumber = Nothing
            objChangeHistory = Nothing
        End Try
    End Function

End Class
