''' <summary>
''' Keeps one KPI master record in memory as typed properties and moves it between those properties
''' and a DataTable from the CBSData.dKPIMst data layer. GetRecord loads the table into rsMain and
''' FillProperties copies its first row out. InsertUpdateRecord copies the properties back with
''' FillRs, passes the table to the data layer and re-reads the properties when the save reports
''' success. On update, RecordChanges first compares the still-unchanged row with the edited
''' properties and logs each difference. On insert, one history entry is written after the save.
''' </summary>
Public Class bKPIMst
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bKPIMst"
    ''' <summary>
    ''' Holds the table last returned by the data layer. Its first row feeds FillProperties and
    ''' receives FillRs, and during an update it still has the old values that RecordChanges
    ''' compares against.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set only by GetRecord when no row is found and never cleared in this class, so it can still
    ''' hold a message from an earlier call.
    ''' </summary>
    Public ErrorStr As String
    Private mobjData As CBSData.dKPIMst
    Private mvarCode As Integer
    Private mvarDescription As String
    Private mvarFrequency As Short
    Private mvarIndustryDate As Object
    Private mvarLastUpToDate As Object
    Private mvarStatus As Short
    Private mvarEntryDate As Object
    Private mvarEntryOpr As Integer
    Private mvarEntryNode As Integer
    ''' <summary>
    ''' Shared by every change-history entry written in one RecordChanges call.
    ''' </summary>
    Private iBatchID As Integer
    Private bDataChanged As Boolean
#Region "Properties"
    Public Property Code As Integer
        Get
            Return mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property
    Public Property Frequency As Short
        Get
            Return mvarFrequency
        End Get
        Set(ByVal value As Short)
            mvarFrequency = value
        End Set
    End Property
    Public Property IndustryDate As Object
        Get
            Return mvarIndustryDate
        End Get
        Set(ByVal value As Object)
            mvarIndustryDate = value
        End Set
    End Property
    Public Property LastUpToDate As Object
        Get
            Return mvarLastUpToDate
        End Get
        Set(ByVal value As Object)
            mvarLastUpToDate = value
        End Set
    End Property
    Public Property Status As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property
    Public Property EntryDate As Object
        Get
            Return mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property
    Public Property EntryOpr As Integer
        Get
            Return mvarEntryOpr
        End Get
        Set(ByVal value As Integer)
            mvarEntryOpr = value
        End Set
    End Property
    Public Property EntryNode As Integer
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property
#End Region
#Region "Data Component"
    Private ReadOnly Property objData As CBSData.dKPIMst
        Get
            Return mobjData
        End Get
    End Property
#End Region
    Public Sub New()
        mobjData = New CBSData.dKPIMst
    End Sub
    Private Sub FillProperties()
        ' With no table loaded the properties keep their values. Otherwise row 0 must exist:
        ' DBNull numbers become 0 and a DBNull Description becomes an empty string.
        If rsMain IsNot Nothing Then
            With rsMain.Rows(0)
                Try
                    Code = IIf(IsDBNull(.Item("Code")), 0, .Item("Code"))
                    Description = IIf(IsDBNull(.Item("Description")), "", .Item("Description"))
                    Frequency = IIf(IsDBNull(.Item("frequency")), 0, .Item("frequency"))
                    IndustryDate = GetDateForDB(.Item("Industrydate"))
                    LastUpToDate = GetDateForDB(.Item("LastUptoDate"))
                    Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                    EntryDate = GetDateForDB(.Item("EntryDate"))
                    EntryOpr = IIf(IsDBNull(.Item("EntryOpr")), 0, .Item("EntryOpr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                ' Reverses FillProperties: 0 and empty strings are stored as DBNull. For example,
                ' Frequency 0 is saved as NULL and reads back as 0. Status is always written as a
                ' number, including 0.
                .Item("Code") = IIf(Code = 0, System.DBNull.Value, Code)
                .Item("Description") = IIf(Description = "", System.DBNull.Value, Description)
                .Item("frequency") = IIf(Frequency = 0, System.DBNull.Value, Frequency)
                .Item("Industrydate") = GetDateForDB(IndustryDate)
                .Item("LastUptoDate") = GetDateForDB(LastUpToDate)
                .Item("Status") = Status
                .Item("EntryDate") = GetDateForDB(EntryDate)
                .Item("EntryOpr") = IIf(EntryOpr = 0, System.DBNull.Value, EntryOpr)
                .Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' A missing record returns False and sets ErrorStr. Any other failure is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try
            ' A Nothing result and an empty table both count as not found. In the empty case
            ' rsMain still keeps the returned table.
            rsMain = objData.GetRecord(pCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            ' A new table has no rows or columns. An update reads rsMain.Rows(0), so GetRecord
            ' must have loaded the record on this instance first.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with whatever the data layer returns for code 0, so the new row
                ' gets that table's columns. The Boolean result and any ErrorStr it sets are not
                ' checked.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                ' Must run before FillRs, which overwrites the old values in rsMain.Rows(0) with
                ' the edited properties.
                RecordChanges()
            End If

            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                FillProperties()
            End If
            'write changehistory   
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Runs for each insert that did not throw. After a successful save, Code and
                ' mvarCode hold the values read back from the saved row.
                ADDChangeHistory(9999, "KPIMst", "Code", CStr(mvarCode), "New Code" & Code, Code, 0,
                                EntryOpr, EntryOpr, 1, EntryNode, Code, 0, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            GetList = objData.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    'Write changes in the ChangeHistory Table
    Private Sub RecordChanges()
        Dim dtCurrentCBSDate As Object
        Dim sOldDate As String = Nothing, sNewDate As String = Nothing
        Try
            'add changes
            dtCurrentCBSDate = FetchWorkingDate(9999)
            ' A batch number is drawn on every update, even if no field differs.
            iBatchID = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                ' Only Description, frequency, IndustryDate, LastUpToDate and Status are compared.
                ' Code and the entry fields are not, and bDataChanged is only set to True.
                Dim objChangeHistory As New bChangeHistory
                ' Both sides are trimmed, and & "" turns Nothing into an empty string. So a stored
                ' " Sales " against a property value of "Sales" records no change.
                If Not rsMain.Rows(0).Item("Description").ToString.Trim = (Description & "").Trim Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "KPIMst", "Description", rsMain.Rows(0).Item("Description").ToString.Trim, "Old Description : " & rsMain.Rows(0).Item("Description").ToString.Trim, (Description & "").Trim, "New Description: " & (Description & "").Trim, Code, 0, dtCurrentCBSDate, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' GetShortValue brings the stored column to a Short before it is compared with the
                ' property. Status is handled the same way.
                If GetShortValue(rsMain.Rows(0).Item("frequency")) <> Frequency Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "KPIMst", "frequency", GetShortValue(rsMain.Rows(0).Item("frequency")), "Old frequency : " & GetShortValue(rsMain.Rows(0).Item("frequency")), Frequency, "New frequency: " & Frequency, Code, 0, dtCurrentCBSDate, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' AreOldDateNewDateDiffer fills sOldDate and sNewDate, and those strings are
                ' logged rather than the raw values. The same two variables are reused for
                ' LastUpToDate.
                If AreOldDateNewDateDiffer(rsMain.Rows(0).Item("IndustryDate"), IndustryDate, sOldDate, sNewDate) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "KPIMst", "IndustryDate", sOldDate, "Old IndustryDate : " & sOldDate, sNewDate, "New IndustryDate : " & sNewDate, Code, 0, dtCurrentCBSDate, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If AreOldDateNewDateDiffer(rsMain.Rows(0).Item("LastUpToDate"), LastUpToDate, sOldDate, sNewDate) Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "KPIMst", "LastUpToDate", sOldDate, "Old LastUpToDate : " & sOldDate, sNewDate, "New LastUpToDate : " & sNewDate, Code, 0, dtCurrentCBSDate, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0).Item("Status")) <> Status Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "KPIMst", "Status", GetShortValue(rsMain.Rows(0).Item("Status")), "Old Status : " & GetShortValue(rsMain.Rows(0).Item("Status")), Status, "New Status: " & Status, Code, 0, dtCurrentCBSDate, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
