' Holds one hot-key definition (key text, module code, description and ID) and moves it between a
' DataTable from CBSData.dHotKey and a set of properties. GetRecord loads rsMain and fills the
' properties, reporting a missing key through ErrorStr rather than an exception.
' InsertUpdateRecord adds a row on insert or reuses row 0 on update, records field differences,
' writes the properties back and saves through the data layer. Every failure inside is wrapped by
' LANVOVEXError with the method name and gModuleName before it is rethrown, and change history is
' written on both insert and update using the Corrected* fields the caller sets.
Option Strict Off
Option Explicit On

Public Class bHotKey
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bHotKey"

    Private rsMain As DataTable
    ''' <summary>
    ''' Set only by GetRecord when no row is found. It is not cleared by a later successful call, so
    ''' it can still hold an earlier message.
    ''' </summary>
    Public ErrorStr As String
    Private WithEvents objData As New CBSData.dHotKey
    Private mvarHotKey As String
    Private mvarModuleCode As Integer
    Private mvarDescr As String
    Private mvarHotkeyID As Short
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer

#Region "set"
#Region "get"
    Public Property HotKey() As String
        Get
            HotKey = mvarHotKey
        End Get
        Set(ByVal Value As String)
            mvarHotKey = Value
        End Set
    End Property
    Public Property ModuleCode() As Integer
        Get
            ModuleCode = mvarModuleCode
        End Get
        Set(ByVal Value As Integer)
            mvarModuleCode = Value
        End Set
    End Property


    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal value As String)
            mvarDescr = value
        End Set
    End Property
    Public Property HotkeyID() As Short
        Get
            HotkeyID = mvarHotkeyID
        End Get
        Set(ByVal Value As Short)
            mvarHotkeyID = Value
        End Set
    End Property

#End Region
#End Region

    ''' <summary>
    ''' Returns early on a missing or empty table, so with no data the properties keep their current
    ''' values.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Return
            If rsMain.Rows.Count = 0 Then Return
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Return
            HotKey = dr("HotKey").ToString()
            ' ModuleCode has no null handling here, unlike the other fields. A null column raises
            ' an error, which LANVOVEXError wraps.
            ModuleCode = dr("ModuleCode")
            Descr = dr("Descr").ToString()
            HotkeyID = GetShortValue(dr("HotkeyID"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Return
            If rsMain.Rows.Count = 0 Then Return
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Normalises values on the way in: a HotKey of " f5 " is stored as "F5" and Descr loses its
    ''' surrounding spaces. ModuleCode and HotkeyID are copied as they are.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Return
            dr("HotKey") = HotKey.Trim.ToUpper()
            dr("ModuleCode") = ModuleCode
            dr("Descr") = Descr.Trim()
            dr("HotkeyID") = HotkeyID
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' A missing key is not treated as an exception here. It sets ErrorStr from resource Trn0551
    ''' and returns False, leaving rsMain as whatever the data layer returned.
    ''' </summary>
    Public Function GetRecord(ByVal HotKey As String) As Boolean
        Try
            rsMain = objData.GetRecord(HotKey)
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

    ''' <summary>
    ''' Update expects a prior successful GetRecord. With no row, RecordChanges reads Rows(0) of an
    ''' empty table, and the resulting error is wrapped and rethrown.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The lookup with an empty key reloads rsMain so that NewRow builds a row with the
                ' table's columns. As a side effect, ErrorStr may be set even though the insert
                ' goes on.
                Call GetRecord("")
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                Call RecordChanges()
            End If

            ' FillRs runs after RecordChanges because it overwrites row 0, which is the baseline
            ' the change comparison reads.
            Call FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' The properties are refreshed from row 0 after the save, so the HotkeyID logged below
            ' is the value the row holds at that point.
            Call FillProperties()

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                Call ADDChangeHistory(CorrectedBranchCode, "HotKey", "HotkeyID", CStr(HotkeyID), "New HotkeyID " & CStr(HotkeyID), HotkeyID, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, HotkeyID, 0.0, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function


    Public Function GetList() As DataTable
        Try
            Return objData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' This is public, but it needs rsMain row 0 to hold stored values, which is true only between
    ''' GetRecord and FillRs. One batch number is drawn per call and shared by every entry it adds.
    ''' </summary>
    Public Sub RecordChanges()
        Dim dtWorkingDate As Object
        Dim objHst As bChangeHistory
        Try
            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            dtWorkingDate = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            objHst = New bChangeHistory()
            With rsMain
                ' Both sides are trimmed and a Nothing property becomes an empty string, so a
                ' stored " F5" against "F5" counts as unchanged.
                If .Rows(0).Item("HotKey").ToString.Trim <> String.Concat(HotKey, "").Trim Then
                    bDataChanged = True
                    objHst.AddChanges(CorrectedBranchCode, iBatchID, "HotKey", "HotKey", .Rows(0).Item("HotKey").ToString.Trim, "Old HotKey : " & .Rows(0).Item("HotKey").ToString.Trim, String.Concat(HotKey, "").Trim, "New HotKey: " & String.Concat(HotKey, "").Trim, HotkeyID, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, HotkeyID, 0.0, Nothing, Nothing)
                End If
                If GetIntegerValue(.Rows(0).Item("ModuleCode")) <> ModuleCode Then
                    bDataChanged = True
                    objHst.AddChanges(CorrectedBranchCode, iBatchID, "HotKey", "ModuleCode", GetIntegerValue(.Rows(0).Item("ModuleCode")), "Old ModuleCode : " & GetIntegerValue(.Rows(0).Item("ModuleCode")), ModuleCode, "New ModuleCode: " & ModuleCode, HotkeyID, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, HotkeyID, 0.0, Nothing, Nothing)
                End If
                If .Rows(0).Item("Descr").ToString.Trim <> String.Concat(Descr, "").Trim Then
                    bDataChanged = True
                    objHst.AddChanges(CorrectedBranchCode, iBatchID, "HotKey", "Descr", .Rows(0).Item("Descr").ToString.Trim, "Old Descr : " & .Rows(0).Item("Descr").ToString.Trim, String.Concat(Descr, "").Trim, "New Description: " & String.Concat(Descr, "").Trim, HotkeyID, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, HotkeyID, 0.0, Nothing, Nothing)
                End If
                ' DataTable column lookup by name is case-insensitive, so "HotKeyID" finds the
                ' HotkeyID column that FillRs writes. The Short property is compared against the
                ' stored value read through GetIntegerValue.
                If GetIntegerValue(.Rows(0).Item("HotKeyID")) <> HotkeyID Then
                    bDataChanged = True
                    objHst.AddChanges(CorrectedBranchCode, iBatchID, "HotKey", "HotKeyID", GetIntegerValue(.Rows(0).Item("HotKeyID")), "Old HotKeyID : " & GetIntegerValue(.Rows(0).Item("HotKeyID")), HotkeyID, "New HotKeyID: " & HotkeyID, HotkeyID, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, HotkeyID, 0.0, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
