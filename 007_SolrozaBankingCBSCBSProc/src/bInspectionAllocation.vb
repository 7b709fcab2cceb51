' Holds one inspection-allocation record as properties and moves it between those properties and
' the first row of a DataTable exchanged with a data-layer object. GetRecord loads a table into
' rsMain and copies its first row into the properties through FillProperties. The caller then
' edits the properties, and InsertUpdateRecord copies them back with FillRs, hands the table to
' the data layer, and re-reads the row if the save succeeds. Update mode relies on rsMain still
' holding the row from an earlier GetRecord, so calls must come in that order. GetList returns the
' data layer's table without touching rsMain.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions


Public Class bInspectionAllocation
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInspectionAllocation"
    'Record Variables
    Private rsMain As DataTable
    ''' <summary>
    ''' Set only when GetRecord finds no row. No method clears it, so after a later success it can
    ''' still hold the old message.
    ''' </summary>
    Public strError As String
    Private mvarInspAuto As Integer 'local copy
    Private mvarInspOfficer As Integer 'local copy
    Private mvarInspBranch As Integer 'local copy
    ''' <summary>
    ''' The date properties are Object so they can keep GetDateForDB's result unchanged. Both
    ''' FillProperties and FillRs route these values through GetDateForDB.
    ''' </summary>
    Private mvarInspStartDate As Object 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarentrydate As Object 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarOpr As Integer 'local copy
    Private mvarSolvedate As Object 'local copy
    Private mvarInsEndDate As Object 'local copy
    Private mvarAuditStartDate As Object 'local copy
    Private mvarstatus As Short 'local copy
    Private mvarAuditType As Short 'local copy
    ''' <summary>
    ''' Created once in the constructor and reused by every call. All database access in this class
    ''' goes through it.
    ''' </summary>
    Private _ObjData As dInspectionAllocation
    Public Property InspAuto() As Integer
        Get
            InspAuto = mvarInspAuto
        End Get
        Set(ByVal value As Integer)
            mvarInspAuto = value
        End Set
    End Property
    Public Property InspOfficer() As Integer
        Get
            InspOfficer = mvarInspOfficer
        End Get
        Set(ByVal value As Integer)
            mvarInspOfficer = value
        End Set
    End Property
    Public Property InspBranch() As Integer
        Get
            InspBranch = mvarInspBranch
        End Get
        Set(ByVal value As Integer)
            mvarInspBranch = value
        End Set
    End Property
    Public Property InspStartDate() As Object
        Get
            InspStartDate = mvarInspStartDate
        End Get
        Set(ByVal value As Object)
            mvarInspStartDate = value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property
    Public Property entrydate() As Object
        Get
            entrydate = mvarentrydate
        End Get
        Set(ByVal value As Object)
            mvarentrydate = value
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal value As Integer)
            mvarOpr = value
        End Set
    End Property
    Public Property Solvedate() As Object
        Get
            Solvedate = mvarSolvedate
        End Get
        Set(ByVal value As Object)
            mvarSolvedate = value
        End Set
    End Property
    Public Property status() As Short
        Get
            status = mvarstatus
        End Get
        Set(ByVal value As Short)
            mvarstatus = value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property
    Public Property InsEndDate() As Object
        Get
            InsEndDate = mvarInsEndDate
        End Get
        Set(ByVal value As Object)
            mvarInsEndDate = value
        End Set
    End Property
    Public Property AuditStartDate() As Object
        Get
            AuditStartDate = mvarAuditStartDate
        End Get
        Set(ByVal value As Object)
            mvarAuditStartDate = value
        End Set
    End Property
    Public Property AuditType() As Short
        Get
            AuditType = mvarAuditType
        End Get
        Set(ByVal value As Short)
            mvarAuditType = value
        End Set
    End Property

    Private ReadOnly Property ObjData() As dInspectionAllocation
        Get
            Return _ObjData
        End Get
    End Property
    Public Sub New()
        _ObjData = New CBSData.dInspectionAllocation
    End Sub
    ''' <summary>
    ''' Reads only the first row, and leaves the properties unchanged when rsMain is Nothing.
    ''' NULL numbers become 0 and a NULL Remarks becomes an empty string. A stored status or
    ''' AuditType outside the Short range raises an overflow that is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    ' A NULL column loads as 0, matching FillRs, which saves 0 as NULL.
                    InspAuto = IIf(IsDBNull(.Item("InspAuto")), 0, .Item("InspAuto"))
                    InspOfficer = IIf(IsDBNull(.Item("InspOfficer")), 0, .Item("InspOfficer"))
                    InspBranch = IIf(IsDBNull(.Item("InspBranch")), 0, .Item("InspBranch"))
                    InspStartDate = GetDateForDB(.Item("InspStartDate"))
                    Remarks = IIf(IsDBNull(.Item("Remarks")), "", .Item("Remarks"))
                    entrydate = GetDateForDB(.Item("entrydate"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    Solvedate = GetDateForDB(.Item("Solvedate"))
                    status = IIf(IsDBNull(.Item("status")), 0, .Item("status"))
                    InsEndDate = GetDateForDB(.Item("InsEndDate"))
                    AuditStartDate = GetDateForDB(.Item("AuditStartDate"))
                    AuditType = IIf(IsDBNull(.Item("AuditType")), 0, .Item("AuditType"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                ' Zero and NULL are treated as one value. For example, InspBranch = 0 is stored as
                ' NULL, and FillProperties turns that NULL back into 0, so a round trip keeps 0.
                .Item("InspAuto") = IIf(InspAuto = 0, DBNull.Value, InspAuto)
                .Item("InspOfficer") = IIf(InspOfficer = 0, DBNull.Value, InspOfficer)
                .Item("InspBranch") = IIf(InspBranch = 0, DBNull.Value, InspBranch)
                .Item("InspBranch") = IIf(InspBranch = 0, DBNull.Value, InspBranch)
                .Item("InspStartDate") = GetDateForDB(InspStartDate)
                ' Remarks = "" is also True when Remarks is Nothing, so an unset remark and an
                ' empty one are both saved as NULL.
                .Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Item("entrydate") = GetDateForDB(entrydate)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("Solvedate") = GetDateForDB(Solvedate)
                .Item("status") = IIf(status = 0, DBNull.Value, status)
                .Item("InsEndDate") = GetDateForDB(InsEndDate)
                .Item("AuditStartDate") = GetDateForDB(AuditStartDate)
                ' Unlike the other numeric columns, AuditType is written as it is, so 0 is saved
                ' as 0 rather than NULL.
                .Item("AuditType") = AuditType
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False and sets strError when the data layer gives Nothing or no rows. Any other
    ''' failure is rethrown through LANVOVEXError with the method and module names.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            ' The returned table replaces rsMain, which discards any row loaded earlier, even when
            ' the new table turns out to be empty.
            rsMain = ObjData.GetRecord(pAuto, Nothing)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Insert mode reloads rsMain from the data layer before filling it. Update mode writes
    ''' into the row that the last successful GetRecord left in rsMain. If no record was ever
    ''' loaded, the empty table created above has no Rows(0), so FillRs fails and the error is
    ''' rethrown through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpDateMode As DataUpdateEnum) As Boolean
        Dim bResult As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpDateMode = DataUpdateEnum.Insert Then
                ' The Boolean result is ignored, and the call serves only to replace rsMain with
                ' the table returned for key 0. If that is Nothing, the Rows.Add below fails and
                ' is rethrown. If the table already holds rows, FillRs writes into its first row
                ' rather than into the row added here.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            bResult = ObjData.InsertUpdateRecord(rsMain)
            ' Re-reading Rows(0) after a successful save makes the properties show whatever the
            ' data layer left in that row. On False they keep the caller's values.
            If bResult = True Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return bResult
    End Function
    Public Function GetList() As DataTable
        Dim Rslist As DataTable = Nothing
        Try
            ' The table comes straight from the data layer and leaves rsMain and the properties
            ' unchanged.
            Rslist = ObjData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return Rslist
    End Function

End Class
