' Loads, edits and saves one fingerprint record, and authorises whole fingerprint batches.
' GetRecord takes a table from dThumbImpressions into rsMain, and FillProperties copies its first
' row into the private fields behind the public properties. InsertUpdateRecord goes the other way:
' FillRs copies the fields into the row and the table goes back to the data layer. On the way out,
' zero and empty values become database NULL, and on the way in NULL becomes zero or an empty
' string. PassRejectRecord works on a separate table holding every row of a batch, stamps
' authoriser fields on each row and saves them together.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Business object for one fingerprint record held in rsMain, plus batch listing, status checks and
''' batch pass or reject. The list and check methods pass straight to dThumbImpressions and wrap any
''' exception with LANVOVEXError and the method name.
''' </summary>
Public Class bThumbImpressions
    Inherits BusinessCommon

    ' Const
    ' ----------------------------------------------------------------------------
    ' gModuleName     - Holds Module Name. Its being used in error raising.
    '
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bThumbImpressions"

    ' Variable declarations
    ' Public variables
    Public ErrorStr As String
    ''' <summary>
    ''' Record status codes. The reject path in PassRejectRecord writes the literal 9, the same
    ''' value as eDelete_Update. It also calls UpdateStatus on the previous batch with 1, the value
    ''' of eCurrent.
    ''' </summary>
    Enum eRecordStatus
        eNew = 0
        eCurrent = 1
        eDelete_Update = 9
        eDelete = 10
    End Enum

    ' Private variables
    Private mvarAuto As Integer
    ''' <summary>
    ''' Backing fields for the numbered properties below. FillProperties sets them from rsMain row 0
    ''' and FillRs copies them back, so a new field needs a line in both methods to survive a load
    ''' and a save.
    ''' </summary>
    Private mvarBatchId As Integer
    Private mvarPrevBatchId As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' EntryType comes from the row as a number and is converted to this enum at run time. FillRs
    ''' writes it even when it is zero.
    ''' </summary>
    Private mvarEntryType As Enums.EnumClass.enThumbEntryType
    Private mvarCustNo As Integer
    ''' <summary>
    ''' Account numbers are carried as Double here and in GetListForSignatory and
    ''' IsSignatoryThumbUnAuthorised. FillRs writes 0 as NULL.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarSignatoriesNo As Integer
    Private mvarUserID As Integer
    Private mvarName As String
    Private mvarThumbTextFIR As String
    Private mvarOperator As Integer
    Private mvarEntryTime As Date
    Private mvarEntryNode As Integer
    ''' <summary>
    ''' PassRejectRecord sets Authorised to 1 on every row of a batch, for both pass and reject.
    ''' FillRs writes 0 as NULL, so an unauthorised record saved through this object has NULL in
    ''' that column.
    ''' </summary>
    Private mvarAuthorised As Short
    Private mvarSupervisor As Integer
    Private mvarAuthoNode As Integer
    Private mvarAuthorisedDateTime As Date
    ''' <summary>
    ''' FillRs writes Status 0 as NULL and FillProperties reads NULL back as 0, so eNew and a NULL
    ''' status look the same to this object.
    ''' </summary>
    Private mvarStatus As Short

    ''' <summary>
    ''' One table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Only Rows(0)
    ''' is read or written. It stays Nothing until GetRecord or InsertUpdateRecord first runs.
    ''' </summary>
    Private rsMain As DataTable

    Public Property ThumbImage() As Byte()
        Get
            ' Returns the array reference held by the object, so changes a caller makes to the
            ' bytes also reach the next FillRs.
            Return mvarThumbImage
        End Get
        Set(ByVal Value As Byte())
            mvarThumbImage = Value
        End Set
    End Property
    Private mvarThumbImage As Byte()

    ''' <summary>
    ''' FINGERID follows the same round trip as the other optional numbers: 0 is saved as NULL and
    ''' NULL is loaded as 0.
    ''' </summary>
    Public Property FINGERID() As Integer
        Get
            FINGERID = mvarFINGERID
        End Get
        Set(ByVal Value As Integer)
            mvarFINGERID = Value
        End Set
    End Property
    Private mvarFINGERID As Integer

    ' 1   Auto
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ' 2   BatchId
    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal Value As Integer)
            mvarBatchId = Value
        End Set
    End Property

    ' 3   PrevBatchId
    Public Property PrevBatchId() As Integer
        Get
            PrevBatchId = mvarPrevBatchId
        End Get
        Set(ByVal Value As Integer)
            mvarPrevBatchId = Value
        End Set
    End Property

    ' 4   BranchCode
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ' 5   EntryType
    Public Property EntryType() As Enums.EnumClass.enThumbEntryType
        Get
            EntryType = mvarEntryType
        End Get
        Set(ByVal Value As Enums.EnumClass.enThumbEntryType)
            mvarEntryType = Value
        End Set
    End Property

    ' 6   CustNo
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    ' 7   Acno
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    ' 8   SignatoriesNo
    Public Property SignatoriesNo() As Integer
        Get
            SignatoriesNo = mvarSignatoriesNo
        End Get
        Set(ByVal Value As Integer)
            mvarSignatoriesNo = Value
        End Set
    End Property

    ' 9   UserID
    Public Property UserID() As Integer
        Get
            UserID = mvarUserID
        End Get
        Set(ByVal Value As Integer)
            mvarUserID = Value
        End Set
    End Property

    ' 10  Name
    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    ' 11  ThumbTextFIR
    Public Property ThumbTextFIR() As String
        Get
            ThumbTextFIR = mvarThumbTextFIR
        End Get
        Set(ByVal Value As String)
            mvarThumbTextFIR = Value
        End Set
    End Property

    ' 11  Operator
    Public Property OperatorId() As Integer
        Get
            ' Backed by mvarOperator, which maps to the Operator column. PassRejectRecord reads
            ' that column as the entry operator and compares it with the authoriser.
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    ' 12  EntryTime
    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property

    ' 13  EntryNode
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    ' 14  Authorised
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ' 15  Supervisor
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    ' 16  AuthoNode
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    ' 17  AuthorisedDateTime
    Public Property AuthorisedDateTime() As Date
        Get
            AuthorisedDateTime = mvarAuthorisedDateTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthorisedDateTime = Value
        End Set
    End Property

    ' 18  Status
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies rsMain row 0 into every backing field, turning NULL into 0 or an empty string and
    ''' passing both dates through GetDateFromDB. The table must hold at least one row; GetRecord
    ''' checks the row count before calling. Any conversion or missing-column error is wrapped with
    ''' the method name.
    ''' </summary>
    Private Sub FillProperties()
        '---------------------------------------------------------------------
        '   Procedure   :   FillProperties
        '
        '   Description :   Fill Data to Properties
        '
        '   Parameters  :
        '
        '   Returns     :
        '
        '   Date        :   01/07/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            With rsMain.Rows(0)
                ' Each value comes back as Object and, with Option Strict Off, is converted at run
                ' time. A value that does not fit the field type raises an error that is wrapped
                ' by LANVOVEXError. IIf evaluates both branches, which does no harm here because
                ' reading a NULL column does not fail.
                mvarAuto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                mvarBatchId = IIf(IsDBNull(.Item("BatchId")), 0, .Item("BatchId"))
                mvarPrevBatchId = IIf(IsDBNull(.Item("PrevBatchId")), 0, .Item("PrevBatchId"))
                mvarBranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                mvarEntryType = IIf(IsDBNull(.Item("EntryType")), 0, .Item("EntryType"))
                mvarCustNo = IIf(IsDBNull(.Item("CustNo")), 0, .Item("CustNo"))
                mvarAcno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                mvarSignatoriesNo = IIf(IsDBNull(.Item("SignatoriesNo")), 0, .Item("SignatoriesNo"))
                mvarUserID = IIf(IsDBNull(.Item("UserID")), 0, .Item("UserID"))
                mvarName = IIf(IsDBNull(.Item("Name")), "", .Item("Name"))
                mvarThumbTextFIR = IIf(IsDBNull(.Item("ThumbTextFIR")), "", .Item("ThumbTextFIR"))
                mvarOperator = IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator"))
                mvarEntryTime = GetDateFromDB(.Item("EntryTime"))
                mvarEntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                mvarAuthorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                mvarSupervisor = IIf(IsDBNull(.Item("Supervisor")), 0, .Item("Supervisor"))
                mvarAuthoNode = IIf(IsDBNull(.Item("AuthoNode")), 0, .Item("AuthoNode"))
                mvarAuthorisedDateTime = GetDateFromDB(.Item("AuthorisedDateTime"))
                mvarStatus = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                mvarFINGERID = IIf(IsDBNull(.Item("FINGERID")), 0, .Item("FINGERID"))
                ' The image is assigned only when the column holds a value. A NULL image therefore
                ' leaves whatever array the object already held. CType needs the column to hold a
                ' byte array; any other type raises an error that the Catch wraps.
                If Not IsDBNull(rsMain.Rows(0)("ThumbImage")) Then
                    mvarThumbImage = CType(rsMain.Rows(0)("ThumbImage"), Byte())
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Writes every backing field into rsMain row 0, mapping 0 and empty strings to DBNull for the
    ''' optional columns. Auto, BatchId, BranchCode and EntryType are written as they are, even when
    ''' zero. Worked case: CustNo 0 is stored as NULL, and FillProperties later reads it back as 0,
    ''' so the value survives a save and reload as 0. rsMain must already hold a row;
    ''' InsertUpdateRecord adds one first when inserting.
    ''' </summary>
    Private Sub FillRs()
        '---------------------------------------------------------------------
        '   Procedure   :   FillRs
        '
        '   Description :   Fill Properties to Data Row Set
        '
        '   Parameters  :
        '
        '   Returns     :
        '
        '   Date        :   01/07/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            With rsMain.Rows(0)
                .Item("Auto") = mvarAuto
                .Item("BatchId") = mvarBatchId
                ' PrevBatchId 0 means no earlier batch and is stored as NULL. PassRejectRecord
                ' touches a previous batch only when this value reads back above 0.
                .Item("PrevBatchId") = IIf(mvarPrevBatchId = 0, DBNull.Value, mvarPrevBatchId)
                .Item("BranchCode") = mvarBranchCode
                .Item("EntryType") = mvarEntryType
                .Item("CustNo") = IIf(mvarCustNo = 0, DBNull.Value, mvarCustNo)
                .Item("Acno") = IIf(mvarAcno = 0, DBNull.Value, mvarAcno)
                .Item("SignatoriesNo") = IIf(mvarSignatoriesNo = 0, DBNull.Value, mvarSignatoriesNo)
                .Item("UserID") = IIf(mvarUserID = 0, DBNull.Value, mvarUserID)
                .Item("Name") = IIf(mvarName = "", DBNull.Value, mvarName)
                .Item("ThumbTextFIR") = IIf(mvarThumbTextFIR = "", DBNull.Value, mvarThumbTextFIR)
                .Item("Operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
                ' Dates go through GetDateForDB, the counterpart of GetDateFromDB used in
                ' FillProperties.
                .Item("EntryTime") = GetDateForDB(mvarEntryTime)
                .Item("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
                .Item("Authorised") = IIf(mvarAuthorised = 0, DBNull.Value, mvarAuthorised)
                .Item("Supervisor") = IIf(mvarSupervisor = 0, DBNull.Value, mvarSupervisor)
                .Item("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
                .Item("AuthorisedDateTime") = GetDateForDB(mvarAuthorisedDateTime)
                .Item("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
                .Item("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
                .Item("FINGERID") = IIf(mvarFINGERID = 0, DBNull.Value, mvarFINGERID)
                ' Nothing becomes NULL. A zero-length array is not Nothing and is written into the
                ' column as it is.
                If IsNothing(mvarThumbImage) = True Then
                    .Item("ThumbImage") = DBNull.Value
                Else
                    .Item("ThumbImage") = mvarThumbImage
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the table dThumbImpressions returns for pAuto, then fills the
    ''' properties from its first row. Returns True only when a row came back. With no rows it
    ''' returns the default False, leaves the properties unchanged and keeps the empty table in
    ''' rsMain.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        '---------------------------------------------------------------------
        '   Procedure   :   GetRecord
        '
        '   Description :   Gets Record
        '
        '   Parameters  :   Auto of the Record
        '
        '   Returns     :   True on Success
        '                   False if the record not found
        '   Date        :   01/07/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Dim objThumbImpressions As dThumbImpressions

        Try
            objThumbImpressions = New dThumbImpressions
            rsMain = objThumbImpressions.GetRecord(pAuto)
            ' If the data layer returned Nothing, reading Rows raises an error here. The Catch
            ' wraps it like any other failure.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' The data-layer object is released on every exit; rsMain keeps the table for later
            ' FillRs and InsertUpdateRecord calls.
            objThumbImpressions = Nothing
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' For an insert, or when nothing has been loaded yet, this calls GetRecord(-1) to get a table
    ''' from the data layer and appends a new row. Otherwise it writes over the row that GetRecord
    ''' loaded, so an update must follow a successful GetRecord. FillRs then copies the properties
    ''' into Rows(0), and the whole table goes to the data layer. UpdateMode is passed ByRef but is
    ''' only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        '---------------------------------------------------------------------
        '   Function    :   InsertUpdateRecord
        '
        '   Description :   Inserts or Updates Records
        '
        '   Parameters  :   UpdateMode
        '
        '   Returns     :
        '
        '   Date        :   01/07/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Dim objThumbImpressions As dThumbImpressions
        Dim Row As DataRow
        Dim blnReturn As Boolean

        Try
            objThumbImpressions = New dThumbImpressions
            ' Or evaluates both sides; neither has side effects. On an insert, FillRs writes to
            ' Rows(0), which is the new row only when the table returned for -1 has no rows.
            If (rsMain Is Nothing) Or (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                GetRecord(-1)
                Row = rsMain.NewRow
                rsMain.Rows.Add(Row)
            End If
            FillRs()


            blnReturn = objThumbImpressions.InsertUpdateRecord(rsMain)
            ' Auto is read back from the row after the save. If the data layer sets a new key in
            ' the row, it is then available through the Auto property.
            mvarAuto = rsMain.Rows(0)("Auto")
            InsertUpdateRecord = blnReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objThumbImpressions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for one batch unchanged. PassRejectRecord fetches the same
    ''' list straight from dThumbImpressions rather than through this method.
    ''' </summary>
    Public Function GetListByBatchId(ByVal pBatchId As Int32) As DataTable
        '---------------------------------------------------------------------
        '   Procedure   :   GetListByBatchId
        '
        '   Description :   Get List Of Thumb Impressions
        '
        '   Parameters  :   Batch Id
        '
        '   Returns     :
        '
        '   Date        :   28/08/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            Dim objThumbImpressions As New dThumbImpressions
            GetListByBatchId = objThumbImpressions.GetListByBatchId(pBatchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBatchId", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Hands back whatever dThumbImpressions gives as the next batch id; nothing is stored on this
    ''' object, and BatchId is not set.
    ''' </summary>
    Public Function GetNextBatchId() As Int32
        '---------------------------------------------------------------------
        '   Procedure   :   GetNextBatchId
        '
        '   Description :   Gets Next Batch Id
        '
        '   Parameters  :
        '
        '   Returns     :
        '
        '   Date        :   28/08/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            Dim objThumbImpressions As New dThumbImpressions
            GetNextBatchId = objThumbImpressions.GetNextBatchId
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' The signatory number is an Int16 here, narrower than the Integer SignatoriesNo property, so
    ''' larger values must not reach this call.
    ''' </summary>
    Public Function GetListForSignatory(ByVal pAcno As Double, ByVal pSignNo As Int16) As DataTable
        '---------------------------------------------------------------------
        '   Procedure   :   GetListForSignatory
        '
        '   Description :   Gets Thumb Records of the signatory
        '
        '   Parameters  :   Account Number, Signatory Number
        '
        '   Returns     :   Datatable
        '
        '   Date        :   28/08/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            Dim objThumbImpressions As New dThumbImpressions
            GetListForSignatory = objThumbImpressions.GetListForSignatory(pAcno, pSignNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSignatory", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Filters by customer number only; the result is the data layer's table as returned.
    ''' </summary>
    Public Function GetListForCustomer(ByVal pCustNo As Int32) As DataTable
        '---------------------------------------------------------------------
        '   Procedure   :   GetListForCustomer
        '
        '   Description :   Gets Thumb Records of the customer
        '
        '   Parameters  :   Cust No
        '
        '   Returns     :   Datatable
        '
        '   Date        :   28/08/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            Dim objThumbImpressions As New dThumbImpressions
            GetListForCustomer = objThumbImpressions.GetListForCustomer(pCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomer", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Same pass-through shape as the customer list, keyed on the user id.
    ''' </summary>
    Public Function GetListForUser(ByVal pUserId As Int32) As DataTable
        '---------------------------------------------------------------------
        '   Procedure   :   GetListForUser
        '
        '   Description :   Gets Thumb Records of the user
        '
        '   Parameters  :   User Id
        '
        '   Returns     :   Datatable
        '
        '   Date        :   28/08/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            Dim objThumbImpressions As New dThumbImpressions
            GetListForUser = objThumbImpressions.GetListForUser(pUserId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUser", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' pUnAuthoBatchNo is ByRef, so whatever batch number the data layer writes into it reaches the
    ''' caller. The Boolean result is passed on unchanged.
    ''' </summary>
    Public Function IsSignatoryThumbUnAuthorised(ByVal pAcno As Double, ByVal pSignNo As Int16, ByRef pUnAuthoBatchNo As Int32) As Boolean
        '---------------------------------------------------------------------
        '   Procedure   :   IsSignatoryThumbUnAuthorised
        '
        '   Description :   Check wether there is any unauthorised batch for the signatory
        '
        '   Parameters  :   Account Number, Signatory Number, Unauthorised Batch Id
        '
        '   Returns     :   Boolean True/False
        '
        '   Date        :   28/08/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            Dim objThumbImpressions As New dThumbImpressions
            IsSignatoryThumbUnAuthorised = objThumbImpressions.IsSignatoryThumbUnAuthorised(pAcno, pSignNo, pUnAuthoBatchNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSignatoryThumbUnAuthorised", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Same contract as the signatory check, keyed on a user id.
    ''' </summary>
    Public Function IsUserThumbUnAuthorised(ByVal pUserID As Int32, ByRef pUnAuthoBatchNo As Int32) As Boolean
        '---------------------------------------------------------------------
        '   Procedure   :   IsUserThumbUnAuthorised
        '
        '   Description :   Check wether there is any unauthorised batch for the user
        '
        '   Parameters  :   User Id, Unauthorised Batch Id
        '
        '   Returns     :   Boolean True/False
        '
        '   Date        :   28/08/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            Dim objThumbImpressions As New dThumbImpressions
            IsUserThumbUnAuthorised = objThumbImpressions.IsUserThumbUnAuthorised(pUserID, pUnAuthoBatchNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsUserThumbUnAuthorised", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Same contract again, keyed on a customer number; read pUnAuthoBatchNo only after the call
    ''' returns.
    ''' </summary>
    Public Function IsCustomerThumbUnAuthorised(ByVal pCustNo As Int32, ByRef pUnAuthoBatchNo As Int32) As Boolean
        '---------------------------------------------------------------------
        '   Procedure   :   IsCustomerThumbUnAuthorised
        '
        '   Description :   Check wether there is any unauthorised batch for the customer
        '
        '   Parameters  :   Cust No, Unauthorised Batch Id
        '
        '   Returns     :   Boolean True/False
        '
        '   Date        :   28/08/07
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------
        Try
            Dim objThumbImpressions As New dThumbImpressions
            IsCustomerThumbUnAuthorised = objThumbImpressions.IsCustomerThumbUnAuthorised(pCustNo, pUnAuthoBatchNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCustomerThumbUnAuthorised", gModuleName)
        End Try
        '---------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Loads every row of pBatchId and takes the first row's Operator as the entry operator of the
    ''' whole batch. It stops with Msg1408 when gPassingLevel of the entry operator is below that of
    ''' pSpr. Pass stamps supervisor, Authorised = 1, authorising node and time on each row. Reject
    ''' does the same and also sets Status to 9; after a successful save it sets the previous batch,
    ''' if any, to status 1. All rows are saved in one InsertUpdateRecord call. Returns True only
    ''' after a successful save.
    ''' </summary>
    Public Function PassRejectRecord(ByVal intPassReject As Enums.EnumClass.TransactionPassRejectEnum, ByVal pBatchId As Integer, ByVal pSpr As Int32, ByVal pAuthoNode As Int32) As Boolean
        '---------------------------------------------------------------------
        '   Procedure   :   PassRejectRecord
        '
        '   Description :   Pass Or Reject Transactions In a Batch
        '
        '   Parameters  :   PassReject, BatchId, Spr, Passing Node
        '
        '   Returns     :
        '
        '   Date        :   25/01/2007
        '
        '   Modification History:
        '
        '   Date        By          Reason
        '---------------------------------------------------------------------

        Dim objThumbImpressions As dThumbImpressions
        ' The batch is held in its own table, separate from rsMain, so passing or rejecting leaves
        ' any single record loaded on this object untouched.
        Dim rsThumbImpressions As DataTable
        Dim intEntryOperator As Integer
        Dim intPrevBatchId As Integer
        Dim Row As DataRow
        Dim i As Int16

        Try
            objThumbImpressions = New dThumbImpressions
            rsThumbImpressions = objThumbImpressions.GetListByBatchId(pBatchId)
            ' If the data layer returns Nothing, the function returns False without setting
            ' ErrorStr.
            If Not rsThumbImpressions Is Nothing Then
                If rsThumbImpressions.Rows.Count > 0 Then
                    ' A NULL Operator leaves intEntryOperator at 0. In that case gPassingLevel(0)
                    ' is compared, and the same-person check only matches a pSpr of 0.
                    If Not rsThumbImpressions.Rows(0).IsNull("Operator") Then
                        intEntryOperator = CType(rsThumbImpressions.Rows(0)("Operator"), Int32)
                    End If
                    ' Worked case: if gPassingLevel gives 2 for the entry operator and 3 for pSpr,
                    ' then 2 < 3 and the call stops with Msg1408. Equal levels, or a lower level
                    ' for pSpr, continue. Every message written to ErrorStr ends with a "|"
                    ' separator.
                    If gPassingLevel(intEntryOperator) < gPassingLevel(pSpr) Then
                        PassRejectRecord = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1408") & "|"
                        Exit Function
                    Else
                        If Not rsThumbImpressions.Rows(0).IsNull("PrevBatchid") Then
                            intPrevBatchId = CType(rsThumbImpressions.Rows(0)("PrevBatchid"), Int32)
                        End If
                        If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                            ' This path exits with the function's default value, False. Only the
                            ' first row's operator is compared, not the operator of each row.
                            If intEntryOperator = pSpr Then
                                ErrorStr = "Entry Operator and Authoriser can not be same|"
                                Exit Function
                            Else
                                ' Now() is called once per row, so rows of one batch can carry
                                ' slightly different authorisation times.
                                For i = 0 To rsThumbImpressions.Rows.Count - 1
                                    Row = rsThumbImpressions.Rows(i)
                                    Row("Supervisor") = pSpr
                                    Row("Authorised") = 1
                                    Row("AuthoNode") = pAuthoNode
                                    Row("AuthorisedDateTime") = Now()
                                Next
                                ' The data layer receives the whole modified table. A False result
                                ' sets ErrorStr and returns the default False.
                                If objThumbImpressions.InsertUpdateRecord(rsThumbImpressions) Then
                                    PassRejectRecord = True
                                Else
                                    ErrorStr = "Error While Passing The Record|"
                                End If
                            End If
                        ElseIf intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                            For i = 0 To rsThumbImpressions.Rows.Count - 1
                                Row = rsThumbImpressions.Rows(i)
                                ' 9 is the value of eDelete_Update in eRecordStatus.
                                Row("Status") = 9  ' Rejected
                                Row("Supervisor") = pSpr
                                Row("Authorised") = 1
                                Row("AuthoNode") = pAuthoNode
                                Row("AuthorisedDateTime") = Now()
                            Next
                            If objThumbImpressions.InsertUpdateRecord(rsThumbImpressions) Then
                                PassRejectRecord = True
                                ' Runs only after the rejected rows are saved. A PrevBatchid that
                                ' was 0 or NULL skips this step. If UpdateStatus fails, its error
                                ' is wrapped and thrown after the reject rows have already been
                                ' saved.
                                If intPrevBatchId > 0 Then
                                    objThumbImpressions = New dThumbImpressions
                                    objThumbImpressions.UpdateStatus(intPrevBatchId, 1)
                                    objThumbImpressions = Nothing
                                End If
                            Else
                                ErrorStr = "Error While Reject The Record|"
                            End If
                        Else
                            'Do Nothing
                        End If
                    End If
                Else
                    ' An empty batch returns False with this message.
                    ErrorStr = "Record Not Found|"
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectRecord", gModuleName)
        Finally
            ' Empties and disposes the batch table on every exit, including the early Exit
            ' Function paths and after an exception.
            If Not rsThumbImpressions Is Nothing Then
                rsThumbImpressions.Rows.Clear()
                rsThumbImpressions.Dispose()
                rsThumbImpressions = Nothing
            End If
        End Try
        '---------------------------------------------------------------------

    End Function

End Class
