' Keeps one request-mapping record in private fields and moves it between those fields and row 0
' of the DataTable rsMain, using dCMSRequestMapping for all database work. GetRecord loads a table
' by batch and request number and copies it into the properties through FillProperties.
' InsertUpdateRecord goes the other way: it uses FillRs to copy the properties into the row and
' then hands the table to the data layer. GetNextBatchId and PassRejectMappingBatch pass straight
' through to the same data class. Each method wraps any failure with LANVOVEXError, tagged with
' its own name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon
Imports Solroza.Banking.CBS.CBSData

Public Class bCMSRequestMapping
    Inherits BusinessCommon
    Private mvarCMSAgentCode As Int32
    Private mvarRequestNo As Int32
    Private mvarBatchId As Int32
    Private mvarRequestType As Int16
    Private mvarOperator As Int32
    Private mvarSupervisor As Int32
    Private mvarEntryTime As Date
    Private mvarEntryNode As Int16
    Private mvarAuthoTime As Date
    Private mvarAuthoNode As Int16
    Private mvarAuthorised As Int16
    Private mvarStatus As Int16
    Private mvarCollectionBatchId As Int32
    Private mvarSendSMStoCust As Int16
    Private mvarSendSMStoAgent As Int16
    Private mvarWorkingDate As Date
    ''' <summary>
    ''' Holds the table from the last GetRecord call, or the one set up by InsertUpdateRecord. Only
    ''' row 0 is mirrored by the properties, so FillProperties and FillRs both need at least one row
    ''' to be present.
    ''' </summary>
    Dim rsMain As DataTable
    Public ErrorStr As String
    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so a rethrown error shows which class and
    ''' method it came from.
    ''' </summary>
    Const gModuleName = "Solroza.Banking.CBS.CBSProc.bCMSRequestMapping"

    Public Property CMSAgentCode() As Int32
        Get
            CMSAgentCode = mvarCMSAgentCode
        End Get
        Set(ByVal value As Int32)
            mvarCMSAgentCode = value
        End Set
    End Property


    Public Property RequestNo() As Int32
        Get
            RequestNo = mvarRequestNo
        End Get
        Set(ByVal value As Int32)
            mvarRequestNo = value
        End Set
    End Property


    Public Property BatchId() As Int32
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal value As Int32)
            mvarBatchId = value
        End Set
    End Property


    Public Property RequestType() As Int16
        Get
            RequestType = mvarRequestType
        End Get
        Set(ByVal value As Int16)
            mvarRequestType = value
        End Set
    End Property


    ''' <summary>
    ''' Exposes mvarOperator, which maps to the column named "Operator", not "OperatorId", in
    ''' FillProperties and FillRs.
    ''' </summary>
    Public Property OperatorId() As Int32
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal value As Int32)
            mvarOperator = value
        End Set
    End Property


    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Int32)
            mvarSupervisor = value
        End Set
    End Property


    ''' <summary>
    ''' EntryTime, AuthoTime and WorkingDate are the only Date properties, and only they pass
    ''' through GetDateFromDB and GetDateForDB.
    ''' </summary>
    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal value As Date)
            mvarEntryTime = value
        End Set
    End Property


    Public Property EntryNode() As Int16
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Int16)
            mvarEntryNode = value
        End Set
    End Property


    Public Property AuthoTime() As Date
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal value As Date)
            mvarAuthoTime = value
        End Set
    End Property


    Public Property AuthoNode() As Int16
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal value As Int16)
            mvarAuthoNode = value
        End Set
    End Property


    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Int16)
            mvarAuthorised = value
        End Set
    End Property


    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Int16)
            mvarStatus = value
        End Set
    End Property


    Public Property CollectionBatchId() As Int32
        Get
            CollectionBatchId = mvarCollectionBatchId
        End Get
        Set(ByVal value As Int32)
            mvarCollectionBatchId = value
        End Set
    End Property


    Public Property SendSMStoCust() As Int16
        Get
            SendSMStoCust = mvarSendSMStoCust
        End Get
        Set(ByVal value As Int16)
            mvarSendSMStoCust = value
        End Set
    End Property


    Public Property SendSMStoAgent() As Int16
        Get
            SendSMStoAgent = mvarSendSMStoAgent
        End Get
        Set(ByVal value As Int16)
            mvarSendSMStoAgent = value
        End Set
    End Property


    Public Property WorkingDate() As Date
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal value As Date)
            mvarWorkingDate = value
        End Set
    End Property
    ''' <summary>
    ''' Reads only row 0 of rsMain, so it must not run on an empty table. A DBNull numeric column
    ''' becomes 0; for example, a null Status loads as 0. With Option Strict Off, each IIf result is
    ''' an Object that is narrowed when assigned, so a stored value outside Int16 range would throw
    ''' for the Int16 properties.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Me.CMSAgentCode = (IIf(IsDBNull(.Rows(0).Item("CMSAgentCode")), 0, .Rows(0).Item("CMSAgentCode")))

            Me.RequestNo = (IIf(IsDBNull(.Rows(0).Item("RequestNo")), 0, .Rows(0).Item("RequestNo")))

            Me.BatchId = (IIf(IsDBNull(.Rows(0).Item("BatchId")), 0, .Rows(0).Item("BatchId")))

            Me.RequestType = (IIf(IsDBNull(.Rows(0).Item("RequestType")), 0, .Rows(0).Item("RequestType")))

            Me.OperatorId = (IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator")))

            Me.Supervisor = (IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor")))

            ' Date columns skip the IsDBNull check and leave null handling to GetDateFromDB.
            Me.EntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))

            Me.EntryNode = (IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode")))

            Me.AuthoTime = GetDateFromDB(.Rows(0).Item("AuthoTime"))

            Me.AuthoNode = (IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode")))

            Me.Authorised = (IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised")))

            Me.Status = (IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")))

            Me.CollectionBatchId = (IIf(IsDBNull(.Rows(0).Item("CollectionBatchId")), 0, .Rows(0).Item("CollectionBatchId")))

            Me.SendSMStoCust = (IIf(IsDBNull(.Rows(0).Item("SendSMStoCust")), 0, .Rows(0).Item("SendSMStoCust")))

            Me.SendSMStoAgent = (IIf(IsDBNull(.Rows(0).Item("SendSMStoAgent")), 0, .Rows(0).Item("SendSMStoAgent")))

            Me.WorkingDate = GetDateFromDB(.Rows(0).Item("WorkingDate"))

        End With
    End Sub
    ''' <summary>
    ''' Mirrors FillProperties column for column. Numeric properties are written as they stand, so a
    ''' column that loaded as DBNull and became 0 is written back as 0, not as null.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("CMSAgentCode") = Me.CMSAgentCode

            .Rows(0).Item("RequestNo") = Me.RequestNo

            .Rows(0).Item("BatchId") = Me.BatchId

            .Rows(0).Item("RequestType") = Me.RequestType

            .Rows(0).Item("Operator") = Me.OperatorId

            .Rows(0).Item("Supervisor") = Me.Supervisor

            .Rows(0).Item("EntryTime") = GetDateForDB(Me.EntryTime)

            .Rows(0).Item("EntryNode") = Me.EntryNode

            .Rows(0).Item("AuthoTime") = GetDateForDB(Me.AuthoTime)

            .Rows(0).Item("AuthoNode") = Me.AuthoNode

            .Rows(0).Item("Authorised") = Me.Authorised

            .Rows(0).Item("Status") = Me.Status

            .Rows(0).Item("CollectionBatchId") = Me.CollectionBatchId

            .Rows(0).Item("SendSMStoCust") = Me.SendSMStoCust

            .Rows(0).Item("SendSMStoAgent") = Me.SendSMStoAgent

            .Rows(0).Item("WorkingDate") = GetDateForDB(Me.WorkingDate)

        End With
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. Otherwise the result stays
    ''' at the Boolean default, False, and the properties keep their old values. rsMain is replaced
    ''' in both cases, so after a miss it holds a table with no rows.
    ''' </summary>
    Public Function GetRecord(ByVal pBatchId As Int32, ByVal pRequestNo As Int32) As Boolean
        Dim dbMain As dCMSRequestMapping
        Try
            dbMain = New dCMSRequestMapping
            rsMain = dbMain.GetRecord(pBatchId, pRequestNo)
            ' Guards FillProperties, which would fail on Rows(0) of an empty table.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch e As Exception
            Throw LANVOVEXError(e, "GetRecord", gModuleName)
        Finally
            dbMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works on whatever rsMain currently holds. For an update without an insert, rsMain should
    ''' still hold the row from a successful GetRecord, because FillRs writes straight into Rows(0).
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dbMain As dCMSRequestMapping
        Try
            dbMain = New dCMSRequestMapping
            ' Both conditions are always evaluated because this is Or, not OrElse; neither check
            ' has side effects.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The -1, -1 lookup reloads rsMain from the data layer, which gives a table with
                ' the record's columns, so that the NewRow on the next line has the right shape.
                GetRecord(-1, -1)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            ' The properties must be set before this call, because FillRs copies every one of them
            ' into the row that is about to be saved.
            FillRs()
            ' The Boolean result comes straight from the data layer; this class does not check it
            ' further.
            InsertUpdateRecord = dbMain.InsertUpdateRecord(rsMain)
        Catch e As Exception
            Throw LANVOVEXError(e, "InsertUpdateRecord", gModuleName)
        Finally
            dbMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fetches the batch number from the data layer; no local counter or caching is kept.
    ''' </summary>
    Public Function GetNextBatchId() As Int32
        Dim dbMain As dCMSRequestMapping
        Try
            dbMain = New dCMSRequestMapping
            GetNextBatchId = dbMain.GetNextBatchId()
        Catch e As Exception
            Throw LANVOVEXError(e, "GetNextBatchId", gModuleName)
        Finally
            dbMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other methods, this one does not use the loaded record or the properties. The
    ''' batch, the supervisor and the authorising node are all passed in, and the data layer's
    ''' result is returned unchanged.
    ''' </summary>
    Public Function PassRejectMappingBatch(pAuthType As TransactionPassRejectEnum, pBatchId As Integer,
                                            pSpr As Integer, pAuthoNode As Integer) As Boolean
        Try
            Dim dbMain As New dCMSRequestMapping
            PassRejectMappingBatch = dbMain.PassRejectMappingBatch(pAuthType, pBatchId, pSpr, pAuthoNode)
        Catch e As Exception
            Throw LANVOVEXError(e, "PassRejectMappingBatch", gModuleName)
        End Try
    End Function


End Class
