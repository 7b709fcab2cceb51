' Business-layer object for one PPOControl record: seven properties mirror one row, and the
' private table rsMain holds that row as read from the data-access class dPPOControl. GetRecord
' loads the row and copies it into the properties through FillProperties. Callers then edit the
' properties and call InsertUpdateRecord. For an update, it first logs each changed field through
' RecordChanges, then copies the properties back into the row with FillRs and hands the table to
' the data layer. An update therefore relies on a prior successful GetRecord so that rsMain holds
' the stored row, and each method rethrows failures through LANVOVEXError with its own name and
' gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS
Public Class bPPOControl
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with each method name to LANVOVEXError so a wrapped error shows where it was raised.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bPPOControl"


    Private mvarCode As Integer
    Public Property Code() As Integer
        Get
            Return mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property
    Private mvarDescription As String
    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property

    Private mvarDeptCode As Integer
    Public Property DeptCode() As Integer
        Get
            Return mvarDeptCode
        End Get
        Set(ByVal value As Integer)
            mvarDeptCode = value
        End Set
    End Property

    Private mvarDA As Decimal
    Public Property DA() As Decimal
        Get
            Return mvarDA
        End Get
        Set(ByVal value As Decimal)
            mvarDA = value
        End Set
    End Property

    Private mvarStatus As Integer
    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property
    Private mvarMedicalAllownce As Decimal
    Public Property MedicalAllownce() As Decimal
        Get
            Return mvarMedicalAllownce
        End Get
        Set(ByVal value As Decimal)
            mvarMedicalAllownce = value
        End Set
    End Property
    Private mvarOrganization As Integer
    Public Property Organization() As Integer
        Get
            Return mvarOrganization
        End Get
        Set(ByVal value As Integer)
            mvarOrganization = value
        End Set
    End Property
    ''' <summary>
    ''' No method here fills this field. Its value goes into every change-history entry that
    ''' RecordChanges writes, so callers set it before an update.
    ''' </summary>
    Public Operator_Renamed As Integer
    ''' <summary>
    ''' Holds the table last returned by the data layer. Row 0 is the only row any method reads or
    ''' writes, and the field stays Nothing until GetRecord or an Insert assigns it.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 or an empty string. It
    ''' needs at least one row, which GetRecord checks before calling. IIf evaluates both branches,
    ''' so each column is read even when null, and the Object result is converted implicitly to the
    ''' property's type.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Description = IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description"))
                DeptCode = IIf(IsDBNull(.Rows(0).Item("DeptCode")), 0, .Rows(0).Item("DeptCode"))
                DA = IIf(IsDBNull(.Rows(0).Item("DA")), 0, .Rows(0).Item("DA"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                MedicalAllownce = IIf(IsDBNull(.Rows(0).Item("MedicalAllownce")), 0, .Rows(0).Item("MedicalAllownce"))
                Organization = IIf(IsDBNull(.Rows(0).Item("Organization")), 0, .Rows(0).Item("Organization"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties back into row 0. Each IIf yields the property itself in both branches,
    ''' so Code 0 writes 0 and Code 5 writes 5. A column that was DBNull when loaded therefore goes
    ''' back as 0 or an empty string rather than DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Code") = IIf(CBool(Code = 0), 0, Code)
                .Rows(0).Item("Description") = IIf(CBool(Description = ""), "", Description)
                .Rows(0).Item("DeptCode") = IIf(CBool(DeptCode = 0), 0, DeptCode)
                .Rows(0).Item("DA") = IIf(CBool(DA = 0), 0, DA)
                .Rows(0).Item("Status") = IIf(CBool(Status = 0), 0, Status)
                .Rows(0).Item("MedicalAllownce") = IIf(CBool(MedicalAllownce = 0), 0, MedicalAllownce)
                .Rows(0).Item("Organization") = IIf(CBool(Organization = 0), 0, Organization)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the data layer's list as is. Clearing RetVal in Finally does not change the
    ''' reference already given to Return.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim RetVal As New DataTable
        Dim dPPOControl As dPPOControl
        Try
            dPPOControl = New dPPOControl
            RetVal = dPPOControl.GetList
            Return RetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            RetVal = Nothing
            dPPOControl = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the record with the given Code and returns True when at least one row comes back. It
    ''' returns False, leaving the properties as they were, when the data layer gives back Nothing
    ''' or an empty table. The data layer always receives Nothing as its second argument, whatever
    ''' dt holds.
    ''' </summary>
    Public Function GetRecord(ByVal Code As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dPPOControl As dPPOControl
        Try
            dPPOControl = New dPPOControl
            dPPOControl = New dPPOControl
            ' rsMain is replaced even when the lookup finds nothing, so the row held before is
            ' discarded either way.
            rsMain = dPPOControl.GetRecord(Code, Nothing)
            GetRecord = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            dPPOControl = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values and returns the data layer's result. Insert appends a
    ''' fresh row after reloading rsMain, while any other mode logs field changes against the row
    ''' already held and so needs a prior GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dPPOControl As New dPPOControl
        Try
            dPPOControl = New dPPOControl
            If UpdateMode = DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain through GetRecord with Code 0 before the new row is appended, so
                ' the table the data layer returns replaces the one created just above.
                GetRecord(0)
                Dim Row As DataRow
                Row = rsMain.NewRow
                rsMain.Rows.Add(Row)
            Else
                ' Must run before FillRs. It compares the row's stored values with the properties,
                ' and once FillRs has copied the properties into the row no difference would
                ' remain to log.
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = dPPOControl.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the save so the properties match the row as it stands after the
            ' data layer call.
            FillProperties()
            dPPOControl = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Adds one change-history entry per field whose value in row 0 differs from the matching
    ''' property. The New_ locals hold the row's values as loaded and are logged on the old side,
    ''' while the properties are logged on the new side. Code itself is not compared and is passed
    ''' as mvarCode to tie each entry to the record.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim Changed As Boolean
            Dim RowCount As Short
            RowCount = 1
            Dim WorkingDate As Object
            WorkingDate = FetchWorkingDate(9999)

            Dim HistoryNumber As Integer
            ' One batch number is drawn per call, before any comparison, and shared by all
            ' entries. A save that changes DA and Status therefore yields two entries under the
            ' same HistoryNumber, and a number is used up even when nothing changed.
            HistoryNumber = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                Dim New_Description As String = IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description"))
                Dim New_DeptCode As Integer = IIf(IsDBNull(.Rows(0).Item("DeptCode")), 0, .Rows(0).Item("DeptCode"))
                Dim New_DA As Decimal = IIf(IsDBNull(.Rows(0).Item("DA")), 0, .Rows(0).Item("DA"))
                Dim New_Status As Integer = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Dim New_MedicalAllownce As Decimal = IIf(IsDBNull(.Rows(0).Item("MedicalAllownce")), 0, .Rows(0).Item("MedicalAllownce"))
                Dim New_Organization As Integer = IIf(IsDBNull(.Rows(0).Item("Organization")), 0, .Rows(0).Item("Organization"))

                Dim ChangeHistory As New bChangeHistory
                If New_Description <> Description Then
                    Changed = True
                    ChangeHistory.AddChanges(9999, HistoryNumber, "PPOcontrol", "Description", New_Description, "Old Description: " & New_Description, Description, "New Description: " & Description, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(RowCount)), Nothing)
                End If
                If New_DeptCode <> DeptCode Then
                    Changed = True
                    ChangeHistory.AddChanges(9999, HistoryNumber, "PPOcontrol", "DeptCode", CStr(New_DeptCode), "Old DeptCode: " & New_DeptCode, CStr(DeptCode), "New DeptCode: " & DeptCode, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(RowCount)), Nothing)
                End If
                ' This is a Decimal comparison, so a stored DA of 12.50 and a property value of
                ' 12.5 count as equal and no entry is written.
                If New_DA <> DA Then
                    Changed = True
                    ChangeHistory.AddChanges(9999, HistoryNumber, "PPOcontrol", "DA", CStr(New_DA), "Old DA: " & New_DA, CStr(DA), "New DA: " & DA, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(RowCount)), Nothing)
                End If
                If New_Status <> Status Then
                    Changed = True
                    ChangeHistory.AddChanges(9999, HistoryNumber, "PPOcontrol", "Status", CStr(New_Status), "Old Status: " & New_Status, CStr(Status), "New Status: " & Status, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(RowCount)), Nothing)
                End If
                If New_MedicalAllownce <> MedicalAllownce Then
                    Changed = True
                    ChangeHistory.AddChanges(9999, HistoryNumber, "PPOcontrol", "MedicalAllownce", CStr(New_MedicalAllownce), "Old MedicalAllownce: " & New_MedicalAllownce, CStr(MedicalAllownce), "New MedicalAllownce: " & MedicalAllownce, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(RowCount)), Nothing)
                End If
                If New_Organization <> Organization Then
                    Changed = True
                    ChangeHistory.AddChanges(9999, HistoryNumber, "PPOcontrol", "Organization", CStr(New_Organization), "Old Organization: " & New_Organization, CStr(Organization), "New Organization: " & Organization, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(RowCount)), Nothing)
                End If
            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RecordChanges", gModuleName))
        End Try
    End Sub

    ''' <summary>
    ''' Returns the data layer's GetAutoNo result and neither reads nor changes this object's record
    ''' state.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim dPPOControl As New dPPOControl
        Try
            Return dPPOControl.GetAutoNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            dPPOControl = Nothing
        End Try
    End Function


End Class
