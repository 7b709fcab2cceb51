' Holds one mapping row in private fields and moves it between those fields and a DataTable
' supplied by dFPCustomerMapping. GetRecord loads the table into rsMain and copies its first row
' into the fields through FillProperties. InsertUpdateRecord copies the fields back through FillRs
' and hands the whole table to the data layer. rsMain is the shared state: calling GetRecord
' before an update makes the save edit the loaded row, while insert mode replaces rsMain with a
' fresh table and a new row. The last two methods pass straight through to the data layer without
' touching rsMain or the fields.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bFPCustomerMapping
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the failing method's name whenever an exception is rethrown.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bFPCustomerMapping"
    Public ErrorStr As String

    ''' <summary>
    ''' Besides the property accessors, FillProperties and FillRs are the only members that read or
    ''' write these fields, always against rsMain's first row.
    ''' </summary>
    Private mvarAutoId As Long 'local copy
    Private mvarFPDataBatchId As Integer 'local copy
    Private mvarFPDataAuto As Integer 'local copy
    Private mvarEntryType As enThumbEntryType 'local copy
    Private mvarMainCustNo As Integer 'local copy
    Private mvarCustNo As Integer 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarEntryTime As Date 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthorisationTime As Date 'local copy
    Private mvarAuthorisationNode As Integer 'local copy
    Private mvarSrNo As Integer 'local copy

    ''' <summary>
    ''' Table from the last GetRecord call; its Rows(0) is the row FillProperties reads and FillRs
    ''' writes, and InsertUpdateRecord saves the whole table.
    ''' </summary>
    Private rsMain As DataTable

    Public Property AutoId() As Long
        Get
            AutoId = mvarAutoId
        End Get
        Set(ByVal vData As Long)
            mvarAutoId = vData
        End Set
    End Property

    Public Property FPDataBatchId() As Integer
        Get
            FPDataBatchId = mvarFPDataBatchId
        End Get
        Set(ByVal vData As Integer)
            mvarFPDataBatchId = vData
        End Set
    End Property

    Public Property FPDataAuto() As Integer
        Get
            FPDataAuto = mvarFPDataAuto
        End Get
        Set(ByVal vData As Integer)
            mvarFPDataAuto = vData
        End Set
    End Property

    Public Property EntryType() As enThumbEntryType
        Get
            EntryType = mvarEntryType
        End Get
        Set(ByVal vData As enThumbEntryType)
            mvarEntryType = vData
        End Set
    End Property

    Public Property MainCustNo() As Integer
        Get
            MainCustNo = mvarMainCustNo
        End Get
        Set(ByVal vData As Integer)
            mvarMainCustNo = vData
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal vData As Integer)
            mvarCustNo = vData
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vData As Short)
            mvarStatus = vData
        End Set
    End Property

    Public Property EntryOperator() As Integer
        Get
            EntryOperator = mvarOperator
        End Get
        Set(ByVal vData As Integer)
            mvarOperator = vData
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal vData As Date)
            mvarEntryTime = vData
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal vData As Integer)
            mvarEntryNode = vData
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal vData As Integer)
            mvarSupervisor = vData
        End Set
    End Property

    Public Property AuthorisationTime() As Date
        Get
            AuthorisationTime = mvarAuthorisationTime
        End Get
        Set(ByVal vData As Date)
            mvarAuthorisationTime = vData
        End Set
    End Property

    Public Property AuthorisationNode() As Integer
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal vData As Integer)
            mvarAuthorisationNode = vData
        End Set
    End Property

    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal value As Integer)
            mvarSrNo = value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) into the fields, turning each DBNull into 0, or into Nothing for the two
    ''' dates, which gives Date's default value. IIf returns Object and Option Strict Off converts
    ''' it at run time, so a stored value that does not fit the field type throws here and is
    ''' rethrown through LANVOVEXError. Needs at least one row; GetRecord only calls it after
    ''' checking the count.
    ''' </summary>
    Private Sub FillProperties()
        Dim objRow As DataRow

        Try
            objRow = rsMain.Rows(0)
            mvarAutoId = IIf(IsDBNull(objRow("AutoID")), 0, objRow("AutoID"))
            mvarFPDataBatchId = IIf(IsDBNull(objRow("FPDataBatchId")), 0, objRow("FPDataBatchId"))
            mvarFPDataAuto = IIf(IsDBNull(objRow("FPDataAuto")), 0, objRow("FPDataAuto"))
            mvarEntryType = IIf(IsDBNull(objRow("EntryType")), 0, objRow("EntryType"))
            mvarMainCustNo = IIf(IsDBNull(objRow("MainCustNo")), 0, objRow("MainCustNo"))
            mvarCustNo = IIf(IsDBNull(objRow("CustNo")), 0, objRow("CustNo"))
            mvarStatus = IIf(IsDBNull(objRow("Status")), 0, objRow("Status"))
            mvarOperator = IIf(IsDBNull(objRow("Operator")), 0, objRow("Operator"))
            mvarEntryTime = IIf(IsDBNull(objRow("EntryTime")), Nothing, objRow("EntryTime"))
            mvarEntryNode = IIf(IsDBNull(objRow("EntryNode")), 0, objRow("EntryNode"))
            mvarSupervisor = IIf(IsDBNull(objRow("Supervisor")), 0, objRow("Supervisor"))
            mvarAuthorisationTime = IIf(IsDBNull(objRow("AuthorisationTime")), Nothing, objRow("AuthorisationTime"))
            mvarAuthorisationNode = IIf(IsDBNull(objRow("AuthorisationNode")), 0, objRow("AuthorisationNode"))
            mvarSrNo = IIf(IsDBNull(objRow("SrNo")), 0, objRow("SrNo"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties. Customer numbers and the operator, node and supervisor ids go
    ''' back as DBNull when 0, so a NULL read in as 0 is saved as NULL again. AutoId, the batch and
    ''' auto ids, EntryType, Status and SrNo are written as they are, even when 0, and both dates go
    ''' through GetDateForDB. Needs a row in rsMain, which InsertUpdateRecord adds on the insert
    ''' path.
    ''' </summary>
    Private Sub FillRs()
        Dim objRow As DataRow

        Try
            objRow = rsMain.Rows(0)
            objRow("AutoId") = mvarAutoId
            objRow("FPDataBatchId") = mvarFPDataBatchId
            objRow("FPDataAuto") = mvarFPDataAuto
            objRow("EntryType") = mvarEntryType
            objRow("MainCustNo") = IIf(mvarMainCustNo = 0, DBNull.Value, mvarMainCustNo)
            objRow("CustNo") = IIf(mvarCustNo = 0, DBNull.Value, mvarCustNo)
            objRow("Status") = mvarStatus
            objRow("Operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
            objRow("EntryTime") = GetDateForDB(mvarEntryTime)
            objRow("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
            objRow("Supervisor") = IIf(mvarSupervisor = 0, DBNull.Value, mvarSupervisor)
            objRow("AuthorisationTime") = GetDateForDB(mvarAuthorisationTime)
            objRow("AuthorisationNode") = IIf(mvarAuthorisationNode = 0, DBNull.Value, mvarAuthorisationNode)
            objRow("SrNo") = mvarSrNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for the batch, auto id and status, and returns
    ''' True only when that table has a row, after loading Rows(0) into the fields. With no row it
    ''' returns False and leaves the fields as they were, but rsMain is still the new empty table.
    ''' The row count is used directly as the condition, so any nonzero count counts as True.
    ''' </summary>
    Public Function GetRecord(ByVal pBatchId As Integer, ByVal FPDataAuto As Long, ByVal status As Short) As Boolean
        Dim objData As dFPCustomerMapping

        Try
            objData = New dFPCustomerMapping
            rsMain = objData.GetRecord(pBatchId, FPDataAuto, status)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the fields through the data layer and returns its result. When rsMain is Nothing or
    ''' the mode is Insert, it first fetches a table with the -1, -1, 0 arguments and appends a new
    ''' row; otherwise FillRs overwrites the row loaded by an earlier GetRecord. Update mode with no
    ''' earlier GetRecord therefore takes the insert path. UpdateMode is passed ByRef but is not
    ''' changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objDR As DataRow
        Dim blnGoodFlag As Boolean
        Dim objData As dFPCustomerMapping

        Try
            objData = New dFPCustomerMapping

            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' The appended row is Rows(0), the one FillRs fills, when this lookup returns an
                ' empty table; if it returned a row, FillProperties would first load that row over
                ' the current field values.
                GetRecord(-1, -1, 0)
                objDR = rsMain.NewRow()
                rsMain.Rows.Add(objDR)
            End If
            FillRs()
            blnGoodFlag = objData.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = blnGoodFlag
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the given auto id as it comes; rsMain and the fields are
    ''' left untouched.
    ''' </summary>
    Public Function GetRecordByFPDataAuto(ByVal FPDataAuto As Long) As DataTable
        Try
            Dim objData As New dFPCustomerMapping
            GetRecordByFPDataAuto = objData.GetRecordByFPDataAuto(FPDataAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByFPDataAuto", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's next id without storing it in AutoId; a caller that wants it saved
    ''' must assign AutoId before InsertUpdateRecord.
    ''' </summary>
    Public Function GetNextAutoId() As Long
        Try
            Dim objData As New dFPCustomerMapping
            GetNextAutoId = objData.GetNextAutoId()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoId", gModuleName)
        End Try
    End Function

End Class
