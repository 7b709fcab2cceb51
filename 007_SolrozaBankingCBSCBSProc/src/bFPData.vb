' Holds one record's columns (Auto, BatchId, CustNo, FingerID, RawData, Template and the entry and
' authorisation fields) in private fields exposed as properties, and moves them to and from a
' DataTable supplied by CBSData.dFPData. GetRecord loads a row by Auto and copies it into the
' fields; InsertUpdateRecord copies the fields back into row 0 and saves through the same data
' class. The table in rsMain is shared state between them, so an update without a fresh Insert
' writes over whatever row GetRecord last loaded. PassRejectRecord works on a whole batch at once,
' reading and saving every row with that BatchId. Every caught exception is rethrown wrapped by
' basGen.LANVOVEXError together with the method name and module name.
Option Strict Off
Option Explicit On

Imports Solroza.CBS.ClsFunctions
Imports Solroza.CBS

Public Class bFPData
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed as the module argument to basGen.LANVOVEXError in every Catch block, so wrapped
    ''' errors name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bFPData"

    ''' <summary>
    ''' Only PassRejectRecord sets this, on business failures that return False instead of throwing;
    ''' each message ends with "|". Callers should read it after a False result.
    ''' </summary>
    Public ErrorStr As String

    Private mvarAuto As Integer 'local copy
    Private mvarBatchId As Integer 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarCustNo As Integer 'local copy
    Private mvarShortName As String 'local copy
    Private mvarFingerID As Integer 'local copy
    Private mvarRawData As String 'local copy
    Private mvarTemplate As String 'local copy
    Private mvarProcessed As Short 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarEntryTime As DateTime 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthoNode As Integer 'local copy
    Private mvarAuthorisedDateTime As DateTime 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarDeviceType As Short    'local copy
    ''' <summary>
    ''' Table returned by the last GetRecord call; FillProperties and FillRs read and write only
    ''' Rows(0). It stays Nothing until GetRecord or InsertUpdateRecord runs.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Values are eNew = 0, eCurrent = 1, eDelete_Update = 9 and, by implicit increment, eDelete =
    ''' 10, which is what a rejected batch gets in its Status column.
    ''' </summary>
    Public Enum eRecordStatus
        eNew
        eCurrent
        eDelete_Update = 9
        eDelete
    End Enum

    Public Property FINGERID() As Integer
        Get
            FINGERID = mvarFingerID
        End Get
        Set(ByVal Value As Integer)
            mvarFingerID = Value
        End Set
    End Property


    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal Value As Integer)
            mvarBatchId = Value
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

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property ShortName() As String
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal Value As String)
            mvarShortName = Value
        End Set
    End Property

    Public Property RawData() As String
        Get
            RawData = mvarRawData
        End Get
        Set(ByVal Value As String)
            mvarRawData = Value
        End Set
    End Property

    Public Property Template() As String
        Get
            Template = mvarTemplate
        End Get
        Set(ByVal Value As String)
            mvarTemplate = Value
        End Set
    End Property

    Public Property Processed() As Short
        Get
            Processed = mvarProcessed
        End Get
        Set(ByVal Value As Short)
            mvarProcessed = Value
        End Set
    End Property

    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property EntryTime() As DateTime
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As DateTime)
            mvarEntryTime = Value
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

    Public Property AuthorisedDateTime() As DateTime
        Get
            AuthorisedDateTime = mvarAuthorisedDateTime
        End Get
        Set(ByVal Value As DateTime)
            mvarAuthorisedDateTime = Value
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

    Public Property DeviceType() As Short
        Get
            DeviceType = mvarDeviceType
        End Get
        Set(ByVal Value As Short)
            mvarDeviceType = Value
        End Set
    End Property


    ''' <summary>
    ''' Requires rsMain to hold at least one row; GetRecord calls this only after checking the row
    ''' count. Null columns become 0 or an empty string, and the two date columns go through
    ''' GetDateFromDB, so no field is left unset.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataRow
        Try

            rsTemp = rsMain.Rows(0)
            ' With Option Strict Off the Object from IIf is converted implicitly to the field's
            ' type, so a non-numeric value in a numeric column raises an error that is wrapped
            ' below.
            mvarAuto = IIf(IsDBNull(rsTemp("Auto")), 0, rsTemp("Auto"))
            mvarBatchId = IIf(IsDBNull(rsTemp("BatchId")), 0, rsTemp("BatchId"))
            mvarBranchCode = IIf(IsDBNull(rsTemp("BranchCode")), 0, rsTemp("BranchCode"))
            mvarCustNo = IIf(IsDBNull(rsTemp("CustNo")), 0, rsTemp("CustNo"))
            mvarShortName = IIf(IsDBNull(rsTemp("ShortName")), "", rsTemp("ShortName"))
            mvarFingerID = IIf(IsDBNull(rsTemp("FingerID")), 0, rsTemp("FingerID"))
            mvarRawData = IIf(IsDBNull(rsTemp("RawData")), "", rsTemp("RawData"))
            mvarTemplate = IIf(IsDBNull(rsTemp("Template")), "", rsTemp("Template"))
            mvarProcessed = IIf(IsDBNull(rsTemp("Processed")), 0, rsTemp("Processed"))
            mvarOperator = IIf(IsDBNull(rsTemp("Operator")), 0, rsTemp("Operator"))
            mvarEntryTime = GetDateFromDB(rsTemp("EntryTime"))
            mvarEntryNode = IIf(IsDBNull(rsTemp("EntryNode")), 0, rsTemp("EntryNode"))
            mvarAuthorised = IIf(IsDBNull(rsTemp("Authorised")), 0, rsTemp("Authorised"))
            mvarSupervisor = IIf(IsDBNull(rsTemp("Supervisor")), 0, rsTemp("Supervisor"))
            mvarAuthoNode = IIf(IsDBNull(rsTemp("AuthoNode")), 0, rsTemp("AuthoNode"))
            mvarAuthorisedDateTime = GetDateFromDB(rsTemp("AuthorisedDateTime"))
            mvarStatus = IIf(IsDBNull(rsTemp("Status")), 0, rsTemp("Status"))
            mvarDeviceType = IIf(IsDBNull(rsTemp("DeviceType")), 0, rsTemp("DeviceType"))
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: for nullable columns a 0 or empty string is written as DBNull,
    ''' so, for example, Status 0 (eNew) is stored as null and reads back as 0. Auto, BranchCode,
    ''' BatchId, FingerID and Processed are always written as they are, zero included.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataRow
        Try

            rsTemp = rsMain.Rows(0)
            rsTemp("Auto") = mvarAuto
            rsTemp("BranchCode") = mvarBranchCode
            rsTemp("BatchId") = mvarBatchId
            rsTemp("CustNo") = IIf(mvarCustNo = 0, DBNull.Value, mvarCustNo)
            rsTemp("ShortName") = IIf(mvarShortName = "", DBNull.Value, mvarShortName)
            rsTemp("FingerID") = mvarFingerID
            rsTemp("RawData") = IIf(mvarRawData = "", DBNull.Value, mvarRawData)
            rsTemp("Template") = IIf(mvarTemplate = "", DBNull.Value, mvarTemplate)
            rsTemp("Processed") = mvarProcessed
            rsTemp("Operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
            rsTemp("EntryTime") = GetDateForDB(mvarEntryTime)
            rsTemp("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
            rsTemp("Authorised") = IIf(mvarAuthorised = 0, DBNull.Value, mvarAuthorised)
            rsTemp("Supervisor") = IIf(mvarSupervisor = 0, DBNull.Value, mvarSupervisor)
            rsTemp("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
            rsTemp("AuthorisedDateTime") = GetDateForDB(mvarAuthorisedDateTime)
            rsTemp("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
            rsTemp("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
            rsTemp("DeviceType") = IIf(mvarDeviceType = 0, DBNull.Value, mvarDeviceType)


        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a row exists for pAuto; otherwise the result stays at its default
    ''' False. Even then rsMain is replaced by the returned table while the fields keep their
    ''' earlier values, because FillProperties is skipped.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim objFP As CBSData.dFPData

        Try
            objFP = New CBSData.dFPData()
            rsMain = objFP.GetRecord(pAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objFP = Nothing
        End Try

    End Function

    ''' <summary>
    ''' UpdateMode is compared but never changed here despite being ByRef. In Insert mode, or when
    ''' nothing has been loaded yet, a fresh table with one new row is prepared; otherwise the row
    ''' from the last GetRecord is overwritten.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsTemp As DataRow
        Dim objclsMain As CBSData.dFPData

        Try
            objclsMain = New CBSData.dFPData()
            If (rsMain Is Nothing) Or (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                ' Called only to get a table with the right columns. FillRs writes to Rows(0), so
                ' the new row is the one filled only if this lookup returns no rows; the Boolean
                ' result is ignored.
                GetRecord(-1)
                rsTemp = rsMain.NewRow
                rsMain.Rows.Add(rsTemp)
            End If

            FillRs()
            InsertUpdateRecord = objclsMain.InsertUpdateRecord(rsMain)
            ' Reads Auto back after the save, so after an insert the property holds whatever value
            ' the data layer left in the row.
            mvarAuto = rsMain.Rows(0)("Auto")

            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objclsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data layer; the numbering rule for batch ids is not decided here.
    ''' </summary>
    Public Function GetNextBatchId() As Integer
        Try
            Dim objBatchData As New CBSData.dFPData()
            GetNextBatchId = objBatchData.GetNextBatchId()
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextBatchId", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table directly without loading it into rsMain, so the properties
    ''' are not changed.
    ''' </summary>
    Public Function GetListForCustomer(ByVal pCustNo As Integer) As DataTable
        Try
            Dim objFpData As New CBSData.dFPData()
            Return objFpData.GetListForCustomer(pCustNo)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForCustomer", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same table that PassRejectRecord reads and saves for a batch.
    ''' </summary>
    Public Function GetListByBatchId(ByVal pBatchId As Integer) As DataTable
        Try
            Dim objFpData As New CBSData.dFPData()
            Return objFpData.GetListByBatchId(pBatchId)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByBatchId", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects every row of batch pBatchId in one save, recording pSpr as Supervisor
    ''' and pAuthoNode as AuthoNode. It returns True only when the save succeeds; business failures
    ''' set ErrorStr and return False, and an exception is wrapped and rethrown.
    ''' </summary>
    Public Function PassRejectRecord(ByVal intPassReject As Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum, ByVal pBatchId As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim rsTemp As DataRow
        Dim objFpData As CBSData.dFPData
        Dim rsRecords As DataTable
        Dim intRowNo As Short
        Dim intEntryEmployeeId As Integer
        Dim intCOTId As Integer

        Try
            objFpData = New CBSData.dFPData()

            'Get All the Record Of Batch
            rsRecords = objFpData.GetListByBatchId(pBatchId)
            If (Not rsRecords Is Nothing) AndAlso (rsRecords.Rows.Count > 0) Then
                ' The entry operator is taken from the first row only and applied to the whole
                ' batch; a null Operator leaves it at 0.
                If Not rsRecords.Rows(0).IsNull("Operator") Then
                    intEntryEmployeeId = rsRecords.Rows(0)("Operator")
                End If

                ' Runs for both Pass and Reject: when gPassingLevel of the entry operator is below
                ' that of the supervisor, nothing is saved.
                If gPassingLevel(intEntryEmployeeId) < gPassingLevel(pSpr) Then
                    PassRejectRecord = False
                    ErrorStr = Me.GetBusinessMessage(BusinessResource.CommonResource, "Msg1408") & "|"
                    PassRejectRecord = False
                    Exit Function
                End If

                If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    ' Only checked when passing; a reject by the same employee who entered the
                    ' batch is still allowed.
                    If intEntryEmployeeId = pSpr Then
                        ErrorStr = "Entry Operator and Authoriser can not be same|"
                        PassRejectRecord = False
                        Exit Function
                    End If

                    ' Stamps every row with the same supervisor, node and the current local time,
                    ' so the batch is saved as a single unit.
                    For intRowNo = 0 To rsRecords.Rows.Count - 1
                        rsTemp = rsRecords.Rows(intRowNo)
                        rsTemp("Supervisor") = pSpr
                        rsTemp("Authorised") = Enums.EnumClass.AuthorisedEnum.Authorised
                        rsTemp("AuthoNode") = pAuthoNode
                        rsTemp("AuthorisedDateTime") = Now
                    Next

                    If objFpData.InsertUpdateRecord(rsRecords) Then
                        PassRejectRecord = True
                    Else
                        ErrorStr = "Error While Passing The Record|"
                    End If

                ElseIf intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    ' A reject also sets Authorised and the supervisor stamp, and additionally
                    ' marks each row eDelete (10) in Status rather than removing it.
                    For intRowNo = 0 To rsRecords.Rows.Count - 1
                        rsTemp = rsRecords.Rows(intRowNo)
                        rsTemp("Status") = eRecordStatus.eDelete
                        rsTemp("Supervisor") = pSpr
                        rsTemp("Authorised") = Enums.EnumClass.AuthorisedEnum.Authorised
                        rsTemp("AuthoNode") = pAuthoNode
                        rsTemp("AuthorisedDateTime") = Now
                    Next
                    If objFpData.InsertUpdateRecord(rsRecords) Then
                        PassRejectRecord = True
                        If intCOTId > 0 Then
                        End If
                    Else
                        ErrorStr = "Error While Reject The Record|"
                    End If
                End If
            Else
                ' An empty or missing batch gives False with this message; it is not treated as an
                ' exception.
                ErrorStr = "Record Not Found|"
            End If
            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "PassRejectRecord", gModuleName)
        Finally
            ' Runs even after the Exit Function calls above, so the batch table is cleared and
            ' disposed on every path.
            If Not rsRecords Is Nothing Then
                rsRecords.Rows.Clear()
                rsRecords.Dispose()
                rsRecords = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' pUnAuthoBatchNo is ByRef and is filled in by the data layer; this method only forwards both
    ''' arguments and the result.
    ''' </summary>
    Public Function IsCustomerFPUnAuthorised(ByVal pCustNo As Integer, ByRef pUnAuthoBatchNo As Integer) As Boolean
        Dim objFpData As CBSData.dFPData
        Try
            objFpData = New CBSData.dFPData
            Return objFpData.IsCustomerFPUnAuthorised(pCustNo, pUnAuthoBatchNo)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsCustomerFPUnAuthorised", gModuleName)
        End Try
    End Function

End Class
