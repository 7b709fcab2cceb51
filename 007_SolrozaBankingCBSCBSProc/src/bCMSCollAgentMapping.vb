' Holds one collection-agent mapping record in private fields exposed as properties, and moves it
' to and from the data-layer object dCMSCollAgentMapping through the shared DataTable rsMain.
' GetRecord loads rsMain and copies its first row into the fields with FillProperties.
' InsertUpdateRecord copies the fields back with FillRs and passes the table to the data layer. An
' insert, or a save with no earlier GetRecord, first builds rsMain afresh with one blank row. The
' remaining methods query batch lists or stamp whole batches as passed or rejected. Every failure
' is rethrown through LANVOVEXError, tagged with the method name and gModuleName. Option Strict
' Off lets the Object results of IIf and of DataRow reads be assigned to typed properties without
' explicit casts.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bCMSCollAgentMapping
    Inherits BusinessCommon
    Private mvarAuto As Integer
    Private mvarCollectionAgentCode As Integer
    Private mvarBatchId As Integer
    Private mvarCBSAcNo As Double
    Private mvarMapIndicator As Short
    Private mvarMappingNo As Integer
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarEntryTime As Date
    Private mvarEntryNode As Short
    Private mvarAuthoTime As Date
    Private mvarAuthoNode As Short
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Both fill
    ''' routines touch only Rows(0), so a row must exist before either runs.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Collects business messages from the batch methods, each followed by "|". This class only
    ''' appends to it and never clears it.
    ''' </summary>
    Public ErrorStr As String
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCMSCollAgentMapping"
    Public Property AutoId() As Integer
        Get
            AutoId = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property CollectionAgentCode() As Integer
        Get
            CollectionAgentCode = mvarCollectionAgentCode
        End Get
        Set(ByVal Value As Integer)
            mvarCollectionAgentCode = Value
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
    Public Property CBSAcNo() As Double
        Get
            CBSAcNo = mvarCBSAcNo
        End Get
        Set(ByVal Value As Double)
            mvarCBSAcNo = Value
        End Set
    End Property
    Public Property MapIndicator() As Short
        Get
            MapIndicator = mvarMapIndicator
        End Get
        Set(ByVal Value As Short)
            mvarMapIndicator = Value
        End Set
    End Property
    Public Property MappingNo() As Integer
        Get
            MappingNo = mvarMappingNo
        End Get
        Set(ByVal Value As Integer)
            mvarMappingNo = Value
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
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property
    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property AuthoTime() As Date
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthoTime = Value
        End Set
    End Property
    Public Property AuthoNode() As Short
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthoNode = Value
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
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning each DBNull column into 0 and reading
    ''' dates through GetDateFromDB. For example, a null Operator column leaves OperatorId at 0.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable
        rsTemp = rsMain
        ' The "Auto" column feeds AutoId, and the later column names differ from some property
        ' names in the same way, such as "Operator" for OperatorId.
        AutoId = IIf(IsDBNull(rsTemp.Rows(0)("Auto")), 0, rsTemp.Rows(0)("Auto"))
        CollectionAgentCode = IIf(IsDBNull(rsTemp.Rows(0)("CollectionAgentCode")), 0, rsTemp.Rows(0)("CollectionAgentCode"))
        BatchId = IIf(IsDBNull(rsTemp.Rows(0)("BatchId")), 0, rsTemp.Rows(0)("BatchId"))
        CBSAcNo = IIf(IsDBNull(rsTemp.Rows(0)("CBSAcNo")), 0, rsTemp.Rows(0)("CBSAcNo"))
        MapIndicator = IIf(IsDBNull(rsTemp.Rows(0)("MapIndicator")), 0, rsTemp.Rows(0)("MapIndicator"))
        MappingNo = IIf(IsDBNull(rsTemp.Rows(0)("MappingNo")), 0, rsTemp.Rows(0)("MappingNo"))
        OperatorId = IIf(IsDBNull(rsTemp.Rows(0)("Operator")), 0, rsTemp.Rows(0)("Operator"))
        Supervisor = IIf(IsDBNull(rsTemp.Rows(0)("Supervisor")), 0, rsTemp.Rows(0)("Supervisor"))
        EntryTime = GetDateFromDB(rsTemp.Rows(0)("EntryTime"))
        EntryNode = IIf(IsDBNull(rsTemp.Rows(0)("EntryNode")), 0, rsTemp.Rows(0)("EntryNode"))
        AuthoTime = GetDateFromDB(rsTemp.Rows(0)("AuthoTime"))
        AuthoNode = IIf(IsDBNull(rsTemp.Rows(0)("AuthoNode")), 0, rsTemp.Rows(0)("AuthoNode"))
        Authorised = IIf(IsDBNull(rsTemp.Rows(0)("Authorised")), 0, rsTemp.Rows(0)("Authorised"))
        Status = IIf(IsDBNull(rsTemp.Rows(0)("Status")), 0, rsTemp.Rows(0)("Status"))
        rsTemp = Nothing
    End Sub
    ''' <summary>
    ''' Mirrors FillProperties in reverse: each zero property becomes DBNull in row 0, so a stored
    ''' null and a stored 0 read back the same way. For example, Status 0 is written as null, and
    ''' dates pass through GetDateForDB.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable
        rsTemp = rsMain
        ' For a new record whose AutoId is still 0, the key column is written as DBNull.
        rsTemp.Rows(0)("Auto") = IIf(AutoId = 0, DBNull.Value, AutoId)
        rsTemp.Rows(0)("CollectionAgentCode") = IIf(CollectionAgentCode = 0, DBNull.Value, CollectionAgentCode)
        rsTemp.Rows(0)("BatchId") = IIf(BatchId = 0, DBNull.Value, BatchId)
        rsTemp.Rows(0)("CBSAcNo") = IIf(CBSAcNo = 0.0#, DBNull.Value, CBSAcNo)
        rsTemp.Rows(0)("MapIndicator") = IIf(MapIndicator = 0, DBNull.Value, MapIndicator)
        rsTemp.Rows(0)("MappingNo") = IIf(MappingNo = 0, DBNull.Value, MappingNo)
        rsTemp.Rows(0)("Operator") = IIf(OperatorId = 0, DBNull.Value, OperatorId)
        rsTemp.Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
        rsTemp.Rows(0)("EntryTime") = GetDateForDB(EntryTime)
        rsTemp.Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
        rsTemp.Rows(0)("AuthoTime") = GetDateForDB(AuthoTime)
        rsTemp.Rows(0)("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
        rsTemp.Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
        rsTemp.Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
        rsTemp = Nothing
    End Sub
    ''' <summary>
    ''' Replaces rsMain with the table the data layer returns for pAuto. It returns True and fills
    ''' the properties only when that table has rows. Otherwise it returns False and leaves the
    ''' properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim dCMSCollAgentMapping As Solroza.Banking.CBS.CBSData.dCMSCollAgentMapping
        Try
            dCMSCollAgentMapping = New Solroza.Banking.CBS.CBSData.dCMSCollAgentMapping
            rsMain = dCMSCollAgentMapping.GetRecord(pAuto)
            ' A nonzero Count converts to True, so this is the "at least one row" test.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dCMSCollAgentMapping = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values. For an update, it writes into the row loaded by the last
    ''' GetRecord. For an insert, it writes into a newly added row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dCMSCollAgentMapping As Solroza.Banking.CBS.CBSData.dCMSCollAgentMapping
        Try
            dCMSCollAgentMapping = New Solroza.Banking.CBS.CBSData.dCMSCollAgentMapping
            ' Both conditions are evaluated because this uses Or, not OrElse. Either one makes the
            ' method discard any loaded row and start over.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Loads the table returned for key 0 into rsMain to give it its columns. The blank
                ' row added next gives FillRs a Rows(0) to write.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            Call FillRs()
            ' The whole of rsMain goes to the data layer, and the Boolean result is what the data
            ' layer returns.
            InsertUpdateRecord = dCMSCollAgentMapping.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dCMSCollAgentMapping = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every mapping row stored under pBatchId, straight from the data layer.
    ''' </summary>
    Public Function GetList(ByVal pBatchId As Integer) As DataTable
        Try
            Dim dCMSCollAgentMapping As dCMSCollAgentMapping = New dCMSCollAgentMapping
            GetList = dCMSCollAgentMapping.GetList(pBatchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The batch number comes entirely from the data layer, and no state in this object changes.
    ''' </summary>
    Public Function GetNextBatchId() As Integer
        Dim dCMSCollAgentMapping As dCMSCollAgentMapping
        Try
            dCMSCollAgentMapping = New dCMSCollAgentMapping
            GetNextBatchId = dCMSCollAgentMapping.GetNextBatchId()
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName)
        Finally
            dCMSCollAgentMapping = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the agent code through as a string and returns the data layer's table unchanged.
    ''' </summary>
    Public Function GetAgentMappingList(ByVal pAgentCode As String) As DataTable
        Try
            Dim dCMSCollAgentMapping As dCMSCollAgentMapping = New dCMSCollAgentMapping
            GetAgentMappingList = dCMSCollAgentMapping.GetAgentMappingList(pAgentCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentMappingList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's list of unauthorised mappings for the given branch and pSpr value,
    ''' unchanged.
    ''' </summary>
    Public Function GetUnAuthoMappingList(ByVal pBranchId As Integer, ByVal pSpr As Integer) As DataTable
        Try
            Dim dCMSCollAgentMapping As dCMSCollAgentMapping = New dCMSCollAgentMapping
            GetUnAuthoMappingList = dCMSCollAgentMapping.GetUnAuthoMappingList(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoMappingList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Authorises a whole batch. It loads the batch's rows and stops early if the batch is already
    ''' authorised. Otherwise it stamps every row with the supervisor, the current time, the node
    ''' and Authorised = 1, then saves the table in one call. On the early stop it appends message
    ''' Trn0238 to ErrorStr and returns False without saving.
    ''' </summary>
    Public Function PassMappingBatch(ByVal pBatchId As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim dCMSCollAgentMapping As dCMSCollAgentMapping
        Dim rsTemp As DataTable
        Try
            dCMSCollAgentMapping = New dCMSCollAgentMapping
            rsTemp = dCMSCollAgentMapping.GetList(pBatchId)
            With rsTemp
                If .Rows.Count > 0 Then
                    ' Only the first row is checked, so all rows of a batch are taken to share one
                    ' authorisation state. A null Authorised counts as not yet authorised.
                    If Not IsDBNull(.Rows(0)("Authorised")) Then
                        If .Rows(0)("Authorised") = 1 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0238") & "|"
                            Exit Function
                        End If
                    End If
                End If
                ' With an empty batch this loop does nothing, and the empty table is still passed
                ' to InsertUpdateRecord.
                For Each rsRow As DataRow In .Rows
                    rsRow("Supervisor") = pSpr
                    ' Now is the local clock of the machine running this code, not a database
                    ' time.
                    rsRow("AuthoTime") = Now
                    rsRow("AuthoNode") = pAuthoNode
                    rsRow("Authorised") = 1
                Next
            End With
            PassMappingBatch = dCMSCollAgentMapping.InsertUpdateRecord(rsTemp)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassMappingBatch", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Rejects a whole batch using the same guard and stamping as PassMappingBatch, and also sets
    ''' Status to 9 on each row. Because rejected rows also get Authorised = 1, a rejected batch is
    ''' then refused by both PassMappingBatch and this method.
    ''' </summary>
    Public Function RejectMappingBatch(ByVal pBatchId As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim dCMSCollAgentMapping As dCMSCollAgentMapping
        Dim rsTemp As DataTable
        Try
            dCMSCollAgentMapping = New dCMSCollAgentMapping
            rsTemp = dCMSCollAgentMapping.GetList(pBatchId)
            With rsTemp
                If .Rows.Count > 0 Then
                    If Not IsDBNull(.Rows(0)("Authorised")) Then
                        If .Rows(0)("Authorised") = 1 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0238") & "|"
                            Exit Function
                        End If
                    End If
                End If
                For Each rsRow As DataRow In .Rows
                    rsRow("Supervisor") = pSpr
                    rsRow("AuthoTime") = Now
                    rsRow("AuthoNode") = pAuthoNode
                    rsRow("Authorised") = 1
                    ' Status 9 is the only field that separates a rejected batch's rows from a
                    ' passed batch's rows.
                    rsRow("Status") = 9
                Next
            End With
            RejectMappingBatch = dCMSCollAgentMapping.InsertUpdateRecord(rsTemp)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectMappingBatch", gModuleName)
        End Try
    End Function
End Class
