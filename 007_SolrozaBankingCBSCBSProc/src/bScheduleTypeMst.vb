' Business object for one schedule type master record: it exposes the record's columns as
' properties, loads them from a DataTable returned by dScheduleTypeMst, and sends edited values
' back through the same table. GetRecord and GetRecordByAlphaCode store the fetched table in
' rsMain and copy its first row into the properties through FillProperties, while
' InsertUpdateRecord copies the properties back into that row through FillRs before handing the
' table to the data layer. rsMain is the shared state tying these together, so an update expects a
' record to have been loaded first, because RecordChanges compares the stored row against the
' edited properties before FillRs overwrites it.
Imports System.Data.SqlTypes
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Public Class bScheduleTypeMst
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bScheduleTypeMst"
    ''' <summary>
    ''' Table from the latest fetch; only Rows(0) is ever read or written, so it is the single
    ''' record this object represents.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Set to the "no records" business message when a lookup finds nothing; a later successful
    ''' lookup does not clear it.
    ''' </summary>
    Public ErrorStr As String

    Private ReadOnly Property objData() As dScheduleTypeMst
    Private mvarCode As Integer
    Private mvarAlphaCode As String
    Private mvarDescription As String
    Private mvarORGDR As Short
    Private mvarORGCR As Short
    Private mvarRESPDR As Short
    Private mvarRESPCR As Short
    Private mvarInstrumentType As Short
    Private mvarStatus As Short
    ''' <summary>
    ''' Typed Object so it can carry whatever GetDateForDB returns in both directions, not only a
    ''' Date.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarEntryOpr As Integer
    Private mvarEntryNode As Integer

    ''' <summary>
    ''' Drawn once per RecordChanges call, so every field change logged by one update shares the
    ''' same batch number.
    ''' </summary>
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' CorrectedOpr and CorrectedNode are written into each change-history entry during an update,
    ''' so callers should set them before calling InsertUpdateRecord with Update.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal pCode As Integer)
            mvarCode = pCode
        End Set
    End Property
    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal pAlphaCode As String)
            mvarAlphaCode = pAlphaCode
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal pDescription As String)
            mvarDescription = pDescription
        End Set
    End Property
    Public Property ORGDR() As Short
        Get
            ORGDR = mvarORGDR
        End Get
        Set(ByVal pORGDR As Short)
            mvarORGDR = pORGDR
        End Set
    End Property
    Public Property ORGCR() As Short
        Get
            ORGCR = mvarORGCR
        End Get
        Set(ByVal pORGCR As Short)
            mvarORGCR = pORGCR
        End Set
    End Property
    Public Property RESPDR() As Short
        Get
            RESPDR = mvarRESPDR
        End Get
        Set(ByVal pRESPDR As Short)
            mvarRESPDR = pRESPDR
        End Set
    End Property
    Public Property RESPCR() As Short
        Get
            RESPCR = mvarRESPCR
        End Get
        Set(ByVal pRESPCR As Short)
            mvarRESPCR = pRESPCR
        End Set
    End Property
    Public Property InstrumentType() As Short
        Get
            InstrumentType = mvarInstrumentType
        End Get
        Set(ByVal pInstrumentType As Short)
            mvarInstrumentType = pInstrumentType
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal pStatus As Short)
            mvarStatus = pStatus
        End Set
    End Property
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal pEntryDate As Object)
            mvarEntryDate = pEntryDate
        End Set
    End Property
    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal pEntryOpr As Integer)
            mvarEntryOpr = pEntryOpr
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal pEntryNode As Integer)
            mvarEntryNode = pEntryNode
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' Backing field of the read-only objData property; every fetch and save goes through this
        ' one data-layer instance.
        _objData = New dScheduleTypeMst
    End Sub

    Private Sub FillProperties()
        ' With no table loaded the properties keep their previous values instead of being reset.
        If Not (rsMain Is Nothing) Then
            With rsMain.Rows(0)
                Try
                    ' NULL columns become 0 or "", and the Object values are converted implicitly
                    ' to each property's type; for example a NULL ORGDR loads as 0.
                    Code = IIf(IsDBNull(.Item("Code")), 0, .Item("Code"))
                    AlphaCode = IIf(IsDBNull(.Item("AlphaCode")), "", .Item("AlphaCode"))
                    Description = IIf(IsDBNull(.Item("Description")), "", .Item("Description"))
                    ORGDR = IIf(IsDBNull(.Item("ORGDR")), 0, .Item("ORGDR"))
                    ORGCR = IIf(IsDBNull(.Item("ORGCR")), 0, .Item("ORGCR"))
                    RESPDR = IIf(IsDBNull(.Item("RESPDR")), 0, .Item("RESPDR"))
                    RESPCR = IIf(IsDBNull(.Item("RESPCR")), 0, .Item("RESPCR"))
                    InstrumentType = IIf(IsDBNull(.Item("InstrumentType")), 0, .Item("InstrumentType"))
                    Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                    EntryDate = GetDateForDB(.Item("EntryDate"))
                    EntryOpr = IIf(IsDBNull(.Item("EntryOpr")), 0, .Item("EntryOpr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                Catch excp As Exception
                    Throw LANVOVEXError(excp, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub

    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                ' Reverse of FillProperties for Code, AlphaCode, Description, InstrumentType,
                ' EntryOpr and EntryNode, where 0 or "" is stored as NULL, while the debit/credit
                ' fields and Status are stored as they are. So InstrumentType 0 is saved as NULL
                ' and reads back as 0, but ORGDR 0 is saved as 0. Throws, wrapped, if rsMain has
                ' no row.
                .Item("Code") = IIf(Code = 0, System.DBNull.Value, Code)
                .Item("AlphaCode") = IIf(AlphaCode = "", System.DBNull.Value, AlphaCode)
                .Item("Description") = IIf(Description = "", System.DBNull.Value, Description)
                .Item("ORGDR") = ORGDR
                .Item("ORGCR") = ORGCR
                .Item("RESPDR") = RESPDR
                .Item("RESPCR") = RESPCR
                .Item("InstrumentType") = IIf(InstrumentType = 0, System.DBNull.Value, InstrumentType)
                .Item("Status") = Status
                .Item("EntryDate") = GetDateForDB(EntryDate)
                .Item("EntryOpr") = IIf(EntryOpr = 0, System.DBNull.Value, EntryOpr)
                .Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False with ErrorStr set when the data layer gives back Nothing or an empty table;
    ''' otherwise only the first row is copied into the properties.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try
            rsMain = objData.GetRecord(pCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551") 'No Records found
                Return False
            End If
            FillProperties()
            Return True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetRecord, keyed on the alpha code instead of the numeric code.
    ''' </summary>
    Public Function GetRecordByAlphaCode(ByVal pAlphaCode As String) As Boolean
        Try
            rsMain = objData.GetRecordByAlphaCode(pAlphaCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551") 'No Records found
                Return False
            End If
            FillProperties()
            Return True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordByAlphaCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Order matters: rsMain must hold a row before FillRs writes Rows(0), history must be recorded
    ''' before FillRs replaces the stored values, and the properties are reloaded only after a
    ''' successful save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with the result for code 0; when that holds no rows, the row
                ' appended next becomes Rows(0), which FillRs then fills. The return value is
                ' ignored, though ErrorStr may be set here.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                ' Must run while Rows(0) still holds the loaded values; after FillRs the old and
                ' new values would match and no change would be logged.
                RecordChanges() 'ChangeHistory
            End If

            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                ' Re-reads Rows(0) so the properties match the row as it stands after the save.
                FillProperties()
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Logs the creation using Code as it stands after the reload, with EntryOpr and
                ' EntryNode as operator and node.
                ADDChangeHistory(9999, "scheduletypemst", "Code", CStr(Code), "New Code " & CStr(Code), Code, 0, EntryOpr, EntryOpr, 1, EntryNode, Code, 0)
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table directly; it does not touch rsMain or the properties.
    ''' </summary>
    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            GetList = objData.GetList()
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Writes one change-history entry per edited field, comparing Rows(0) as loaded against the
    ''' current properties. Code, EntryDate, EntryOpr and EntryNode are never compared.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim pWorkingDate As Object
            pWorkingDate = FetchWorkingDate(9999)
            ' One batch number per call, taken from the running-number sequence, even when no
            ' field turns out to differ.
            iBatchID = CType((New bRunningNumbers).NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID), Integer)

            With rsMain
                Dim clsChangeHistory As New bChangeHistory
                ' Both sides are trimmed, and appending "" turns a Nothing property into "", so a
                ' NULL column and a Nothing property count as equal. For example, a stored "ABC "
                ' against a property "ABC" logs nothing.
                If .Rows(0).Item("AlphaCode").ToString.Trim() <> (AlphaCode & "").Trim Then
                    bDataChanged = True
                    clsChangeHistory.AddChanges(9999, iBatchID, "scheduletypemst", "AlphaCode", .Rows(0).Item("AlphaCode").ToString.Trim(), "Old AlphaCode : " & .Rows(0).Item("AlphaCode").ToString.Trim(), (AlphaCode & "").Trim(), "New AlphaCode: " & (AlphaCode & "").Trim(), Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0)
                End If
                If .Rows(0).Item("Description").ToString.Trim() <> (Description & "").Trim Then
                    bDataChanged = True
                    clsChangeHistory.AddChanges(9999, iBatchID, "scheduletypemst", "Description", .Rows(0).Item("Description").ToString.Trim(), "Old Description : " & .Rows(0).Item("Description").ToString.Trim(), (Description & "").Trim(), "New Description: " & (Description & "").Trim(), Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0)
                End If
                ' Numeric fields are compared after GetShortValue on the stored value; a stored
                ' ORGDR of 1 against a property of 2 logs old "1" and new "2".
                If GetShortValue(.Rows(0).Item("ORGDR")) <> ORGDR Then
                    bDataChanged = True
                    clsChangeHistory.AddChanges(9999, iBatchID, "scheduletypemst", "ORGDR", CStr(GetShortValue(.Rows(0).Item("ORGDR"))), "Old ORGDR : " & CStr(GetShortValue(.Rows(0).Item("ORGDR"))), CStr(ORGDR), "New ORGDR: " & CStr(ORGDR), Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0)
                End If
                If GetShortValue(.Rows(0).Item("ORGCR")) <> ORGCR Then
                    bDataChanged = True
                    clsChangeHistory.AddChanges(9999, iBatchID, "scheduletypemst", "ORGCR", CStr(GetShortValue(.Rows(0).Item("ORGCR"))), "Old ORGCR : " & CStr(GetShortValue(.Rows(0).Item("ORGCR"))), CStr(ORGCR), "New ORGCR: " & CStr(ORGCR), Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0)
                End If
                If GetShortValue(.Rows(0).Item("RESPDR")) <> RESPDR Then
                    bDataChanged = True
                    clsChangeHistory.AddChanges(9999, iBatchID, "scheduletypemst", "RESPDR", CStr(GetShortValue(.Rows(0).Item("RESPDR"))), "Old RESPDR : " & CStr(GetShortValue(.Rows(0).Item("RESPDR"))), CStr(RESPDR), "New RESPDR: " & CStr(RESPDR), Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0)
                End If
                If GetShortValue(.Rows(0).Item("RESPCR")) <> RESPCR Then
                    bDataChanged = True
                    clsChangeHistory.AddChanges(9999, iBatchID, "scheduletypemst", "RESPCR", CStr(GetShortValue(.Rows(0).Item("RESPCR"))), "Old RESPCR : " & CStr(GetShortValue(.Rows(0).Item("RESPCR"))), CStr(RESPCR), "New RESPCR: " & CStr(RESPCR), Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0)
                End If
                If GetShortValue(.Rows(0).Item("InstrumentType")) <> InstrumentType Then
                    bDataChanged = True
                    clsChangeHistory.AddChanges(9999, iBatchID, "scheduletypemst", "InstrumentType", CStr(GetShortValue(.Rows(0).Item("InstrumentType"))), "Old InstrumentType : " & CStr(GetShortValue(.Rows(0).Item("InstrumentType"))), CStr(InstrumentType), "New InstrumentType: " & CStr(InstrumentType), Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0)
                End If
                If GetShortValue(.Rows(0).Item("Status")) <> Status Then
                    bDataChanged = True
                    clsChangeHistory.AddChanges(9999, iBatchID, "scheduletypemst", "Status", CStr(GetShortValue(.Rows(0).Item("Status"))), "Old Status : " & CStr(GetShortValue(.Rows(0).Item("Status"))), CStr(Status), "New Status: " & CStr(Status), Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0)
                End If
            End With

        Catch excp As Exception
            Throw LANVOVEXError(excp, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
