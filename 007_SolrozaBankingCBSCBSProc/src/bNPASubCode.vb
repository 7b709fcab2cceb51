' Keeps one NPA sub-code record as properties backed by a cached DataTable, and loads and saves it
' through the data-layer class dNPASubCode. GetRecord fills rsMain and the properties.
' InsertUpdateRecord writes the properties into rsMain's first row and passes the table on. Before
' an update, RecordChanges compares the stored name with the new one and logs a change-history
' entry, so row 0 must still hold the old values when it runs.
Option Strict On
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bNPASubCode
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bNPASubCode"

#Region "Properites Declaration"

    Private mvarAuto As Integer

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Private mvarNPACode As Integer

    Public Property NPACode() As Short
        Get
            NPACode = CShort(mvarNPACode)
        End Get
        Set(ByVal value As Short)
            mvarNPACode = value
        End Set
    End Property

    Private mvarNPASubCode As Integer

    Public Property NPASubCode() As Short
        Get
            NPASubCode = CShort(mvarNPASubCode)
        End Get
        Set(ByVal value As Short)
            mvarNPASubCode = value
        End Set
    End Property

    Private mvarName As String

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property

    ''' <summary>
    ''' Operator identifier that RecordChanges puts into each history entry; nothing in this class
    ''' sets it, so the caller sets it before saving.
    ''' </summary>
    Public Operator_Renamed As Integer

#End Region

    Private rsMain As DataTable

    Private Sub FillProperties()
        Dim rsTemp As DataTable
        rsTemp = rsMain
        Auto_Renamed = CInt(IIf(IsDBNull(rsTemp.Rows(0)("Auto")) = True, 0, rsTemp.Rows(0)("Auto")))
        NPACode = CShort(IIf(IsDBNull(rsTemp.Rows(0)("NPACode")) = True, 0, rsTemp.Rows(0)("NPACode")))
        NPASubCode = CShort(IIf(IsDBNull(rsTemp.Rows(0)("NPASubCode")) = True, 0, rsTemp.Rows(0)("NPASubCode")))
        Name = CStr(IIf(IsDBNull(rsTemp.Rows(0)("Name")) = True, "", rsTemp.Rows(0)("Name")))
        rsTemp = Nothing
    End Sub

    Private Sub FillRs()
        Dim rsTemp As DataTable
        rsTemp = rsMain
        rsTemp.Rows(0)("NPACode") = NPACode
        rsTemp.Rows(0)("NPASubCode") = NPASubCode
        rsTemp.Rows(0)("Name") = Name
        rsTemp = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only when a row comes back. Otherwise the result stays False and the properties
    ''' keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal iNpaCode As Integer, ByVal iNpaSubCode As Integer) As Boolean
        Try
            Dim dNPASubCode As dNPASubCode
            dNPASubCode = New dNPASubCode
            rsMain = dNPASubCode.GetRecord(iNpaCode, iNpaSubCode)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            dNPASubCode = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim dNPASubCode As dNPASubCode
        Try
            dNPASubCode = New dNPASubCode
            ' Without a prior fetch, GetRecord(0, 0) supplies a table with the data layer's
            ' columns for FillRs to write into.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0, 0)
            End If
            ' For an insert the table is cut down to just the new row, so only that row is saved.
            ' For an update, RecordChanges must run before FillRs: once FillRs copies Name into
            ' row 0, the old and new names would match and no history would be written.
            If UpdateMode = EnumClass.DataUpdateEnum.INSERT Then
                Dim rsTemp As DataRow
                rsTemp = rsMain.NewRow
                rsMain.Rows.Clear()
                rsMain.Rows.Add(rsTemp)
            Else
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = dNPASubCode.InsertUpdateRecord(rsMain)
            dNPASubCode = Nothing
            If InsertUpdateRecord = True Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dNPASubCode = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes the working date and a new batch number, then adds a history entry for the Name column
    ''' only, and only when the name differs. Example: a stored DBNull and a Name of "Loss" give the
    ''' old value "" and the texts "Old Name: " and "New Name: Loss". The batch number is drawn even
    ''' when nothing changed.
    ''' </summary>
    Private Sub RecordChanges()
        Dim bHOChange As Boolean
        Dim dLastCBSDate As Object
        Dim oChangeHistory As bChangeHistory
        Dim sOldVal As String
        Dim lUniqueId As Integer

        Try
            dLastCBSDate = FetchWorkingDate(9999)
            lUniqueId = CInt(New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))

            With rsMain
                sOldVal = CStr(IIf(IsDBNull(.Rows(0)("Name")) = True, "", .Rows(0)("Name")))
                oChangeHistory = New bChangeHistory
                If sOldVal <> Name Then
                    bHOChange = True
                    oChangeHistory.AddChanges(9999, lUniqueId, "NpaSubcodeMst", "Name", sOldVal, "Old Name: " & sOldVal, Name, "New Name: " & Name, 0, 0, dLastCBSDate, Operator_Renamed, 0, 0, 0, DBNull.Value, NPACode, NPASubCode, 0, Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Always asks the data layer for the list with a zero argument and returns its table as is.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim dNPASubCode As dNPASubCode
        Dim rsTemp As DataTable
        Try
            dNPASubCode = New dNPASubCode
            rsTemp = dNPASubCode.GetList(0)
            GetList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dNPASubCode = Nothing
            rsTemp = Nothing
        End Try
    End Function

End Class
