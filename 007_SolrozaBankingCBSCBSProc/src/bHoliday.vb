' Wraps one holiday record (Code, Description, Multiple) around a single-row DataTable that is
' fetched from and saved through CBSData.dHoliday. GetRecord loads rsMain and copies row 0 into
' the properties. InsertUpdateRecord either appends a fresh row or reuses row 0, logs field
' differences, writes the properties back into the row and hands the table to the data layer.
' rsMain is the shared state: it holds the stored values that RecordChanges compares against until
' FillRs overwrites them, so the call order inside InsertUpdateRecord matters. Inserts and updates
' both add change-history entries tagged with the Corrected* operator, node and branch fields.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Solroza.Banking.CBS

Public Class bHoliday
    Inherits BusinessCommon

    Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bHoliday"
    Private mvarCode As Short
    Private mvarDescription As String
    Private mvarMultiple As Short
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' The caller sets these before InsertUpdateRecord, and they are passed to the change-history
    ''' calls as operator, node and branch. A branch of 0 is overwritten with 9999 before logging.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer

    ''' <summary>
    ''' Holds the record last read by GetRecord, and row 0 is the only row this class reads or
    ''' writes.
    ''' </summary>
    Private rsMain As New DataTable
    Private dr As DataRow

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Short)
            mvarCode = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property

    Public Property Multiple() As Short
        Get
            Multiple = mvarMultiple
        End Get
        Set(ByVal value As Short)
            mvarMultiple = value
        End Set
    End Property

    ''' <summary>
    ''' Reads row 0 of rsMain into the properties, turning DBNull into 0 or an empty string. An
    ''' empty table makes Rows(0) fail, and that error is wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain
            Code = IIf(IsDBNull(rsTemp.Rows(0).Item("Code")), 0, rsTemp.Rows(0).Item("Code"))
            Description = IIf(IsDBNull(rsTemp.Rows(0).Item("Description")), "", rsTemp.Rows(0).Item("Description"))
            Multiple = IIf(IsDBNull(rsTemp.Rows(0).Item("Multiple")), 0, rsTemp.Rows(0).Item("Multiple"))
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of FillProperties: 0 and empty strings are stored as DBNull, so Multiple = 0 is
    ''' written as DBNull and reads back as 0.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain
            rsTemp.Rows(0).Item("Code") = IIf(Code = 0, System.DBNull.Value, Code)
            rsTemp.Rows(0).Item("Description") = IIf(Description = "", System.DBNull.Value, Description)
            rsTemp.Rows(0).Item("Multiple") = IIf(Multiple = 0, System.DBNull.Value, Multiple)
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer yields at least one row. Otherwise it returns the
    ''' default False and leaves the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal HolidayID As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As New CBSData.dHoliday

        Try
            objData = New CBSData.dHoliday
            rsMain = objData.GetRecord(HolidayID)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As New CBSData.dHoliday

        Try
            objData = New CBSData.dHoliday
            ' On insert, rsMain is reloaded through GetRecord(0), and the new row built below
            ' takes that table's columns.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            ' RecordChanges must run while row 0 still holds the stored values. After FillRs it
            ' would compare the properties with themselves and log nothing.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                Call RecordChanges()
            End If

            Call FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            ' The properties are reread from the row after the save, so the Code written to
            ' history is the value rsMain holds at that point.
            Call FillProperties()
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                Call ADDChangeHistory(CorrectedBranchCode, "Holiday", "Code", CStr(Code), "New Code " & CStr(Code), Code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Code, 0.0, Nothing, Nothing, 0)
            End If
            objData = Nothing
            Return InsertUpdateRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim objData As New CBSData.dHoliday
        Dim rsTemp As New DataTable

        Try
            objData = New CBSData.dHoliday
            rsTemp = objData.GetList
            objData = Nothing
            GetList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares row 0 of rsMain with the current properties and adds one history entry per
    ''' differing field. When dtTemp is supplied it replaces rsMain first, and every entry in one
    ''' call shares a single batch number drawn at the start.
    ''' </summary>
    Private Sub RecordChanges(Optional ByVal dtTemp As DataTable = Nothing)
        Dim objHst As bChangeHistory
        Dim dtWorkingDate As Object
        Try

            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            dtWorkingDate = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            If dtTemp IsNot Nothing Then
                rsMain = dtTemp
            End If
            With rsMain
                objHst = New bChangeHistory()
                If GetShortValue(rsMain.Rows(0).Item("Code")) <> Code Then
                    bDataChanged = True
                    objHst.AddChanges(CorrectedBranchCode, iBatchID, "Holiday", "Code", CStr(GetShortValue(.Rows(0).Item("Code"))), "Old Code : " & GetShortValue(.Rows(0).Item("Code")), Code, "New Code: " & Code, Code, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, 0.0, Nothing, Nothing)
                End If
                ' Both sides are trimmed, and String.Concat turns a Nothing Description into an
                ' empty string, so a stored "New Year " against "New Year" logs no change.
                If .Rows(0).Item("Description").ToString.Trim <> String.Concat(Description, "").Trim Then
                    bDataChanged = True
                    objHst.AddChanges(CorrectedBranchCode, iBatchID, "Holiday", "Description", .Rows(0).Item("Description").ToString.Trim, "Old Description : " & .Rows(0).Item("Description").ToString.Trim, String.Concat(Description, "").Trim, "New Description: " & String.Concat(Description, "").Trim, Code, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, 0.0, Nothing, Nothing)
                End If

                If GetShortValue(.Rows(0).Item("Multiple")) <> Multiple Then
                    bDataChanged = True
                    objHst.AddChanges(CorrectedBranchCode, iBatchID, "Holiday", "Multiple", CStr(GetShortValue(.Rows(0).Item("Multiple"))), "Old Multiple : " & GetShortValue(.Rows(0).Item("Multiple")), Multiple, "New Multiple: " & Multiple, Code, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, 0.0, Nothing, Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub
End Class
