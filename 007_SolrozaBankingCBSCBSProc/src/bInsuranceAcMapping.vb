' Stores three GL account numbers for each branch and insurance scheme, and moves one such record
' between the class fields and a DataTable that the dInsuranceAcMapping data class loads, saves
' and deletes. GetRecord loads a record by its Auto key and GetRecordNew by branch and scheme, and
' both copy row 0 into the fields. For a new record, InsertUpdateRecord builds a one-row table.
' For an update, it first logs each changed field to change history and then writes the fields
' over the loaded row. The rsMain table carries the loaded row between these calls, so an update
' needs a prior load of the record being changed.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bInsuranceAcMapping : Inherits BusinessCommon

    'Local Constants
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInsuranceAcMapping"

    'Properties Variables
    Private mvarAuto As Integer
    Private mvarBranchcode As Integer
    Private mvarInsScheme As Short
    Private mvarInsGLAcno As Double
    ''' <summary>
    ''' A public field rather than a property. RecordChanges passes it into every change-history
    ''' entry, so callers set it before an update.
    ''' </summary>
    Public Operator_Renamed As Integer
    Private mvarInsNodalBrGLAcno As Double
    Private mvarInsNodalLinkBrGLAcno As Double

    Private rsMain As DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property Branchcode() As Integer
        Get
            Branchcode = mvarBranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchcode = Value
        End Set
    End Property

    Public Property InsScheme() As Short
        Get
            InsScheme = mvarInsScheme
        End Get
        Set(ByVal Value As Short)
            mvarInsScheme = Value
        End Set
    End Property

    Public Property InsGLAcno() As Double
        Get
            InsGLAcno = mvarInsGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsGLAcno = Value
        End Set
    End Property

    Public Property InsNodalBrGLAcno() As Double
        Get
            InsNodalBrGLAcno = mvarInsNodalBrGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsNodalBrGLAcno = Value
        End Set
    End Property

    Public Property InsNodalLinkBrGLAcno() As Double
        Get
            InsNodalLinkBrGLAcno = mvarInsNodalLinkBrGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsNodalLinkBrGLAcno = Value
        End Set
    End Property


    ''' <summary>
    ''' Nulls become 0. Auto is read here, but FillRs never writes it back, so a save leaves the
    ''' Auto column of an existing row as loaded.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")) = True, 0, .Rows(0).Item("auto"))
            mvarBranchcode = IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode"))
            mvarInsScheme = IIf(IsDBNull(.Rows(0).Item("InsScheme")) = True, 0, .Rows(0).Item("InsScheme"))
            mvarInsGLAcno = IIf(IsDBNull(.Rows(0).Item("InsGLAcno")) = True, 0, .Rows(0).Item("InsGLAcno"))
            mvarInsNodalBrGLAcno = IIf(IsDBNull(.Rows(0).Item("InsNodalBrGLAcno")) = True, 0, .Rows(0).Item("InsNodalBrGLAcno"))
            mvarInsNodalLinkBrGLAcno = IIf(IsDBNull(.Rows(0).Item("InsNodalLinkBrGLAcno")) = True, 0, .Rows(0).Item("InsNodalLinkBrGLAcno"))
        End With
    End Sub

    ''' <summary>
    ''' Writes every column except Auto into row 0, so for a new row the Auto column is not set
    ''' here.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("BranchCode") = mvarBranchcode
            .Rows(0).Item("InsScheme") = mvarInsScheme
            .Rows(0).Item("InsGLAcno") = mvarInsGLAcno
            .Rows(0).Item("InsNodalBrGLAcno") = mvarInsNodalBrGLAcno
            .Rows(0).Item("InsNodalLinkBrGLAcno") = mvarInsNodalLinkBrGLAcno
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when a row is found. With no row, the properties keep their previous
    ''' values and the result is False. Errors are wrapped and rethrown, whereas
    ''' bBCTTTransactions.GetRecord returns False on an error.
    ''' </summary>
    Public Function GetRecord(ByVal iAuto As Integer) As Boolean
        Try
            Dim dInsuranceAcMapping As New dInsuranceAcMapping
            rsMain = dInsuranceAcMapping.GetRecord(iAuto)

            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            dInsuranceAcMapping = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' When nothing is loaded, GetRecord(0) gives rsMain a table from the data class, so there are
    ''' columns to clone or a row to update.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dInsuranceAcMapping As dInsuranceAcMapping
        Try
            dInsuranceAcMapping = New dInsuranceAcMapping
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Call GetRecord(0)
            End If
            If UpdateMode = 1 Then
                ' Clone copies only the columns and not the rows, so the table that is saved holds
                ' just the new row at index 0, which is where FillRs writes.
                rsMain = rsMain.Clone()
                Dim rsNewRow As DataRow
                rsNewRow = rsMain.NewRow
                rsMain.Rows.Add(rsNewRow)
            Else
                ' RecordChanges must run before FillRs, because it reads the old values from row
                ' 0, and FillRs then overwrites them with the properties.
                RecordChanges()
            End If
            Call FillRs()
            InsertUpdateRecord = dInsuranceAcMapping.InsertUpdateRecord(rsMain)
            dInsuranceAcMapping = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName)
        Finally
            dInsuranceAcMapping = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares each saved column in row 0 with its matching property and adds one change-history
    ''' entry for each field that differs. All entries share one batch number from the
    ''' running-number series and are dated with the branch's working date. For example, a stored
    ''' InsScheme of 3 and a property of 5 give one entry with old value 3, text 'Old InsScheme: 3',
    ''' new value 5 and text 'New InsScheme: 5'. Auto is not compared; mvarAuto is passed in every
    ''' entry.
    ''' </summary>
    Private Sub RecordChanges()
        Dim bAnyChanges As Boolean
        Try
            Dim WorkingDate As Object
            Dim triggerAuto As Integer
            Dim bChangeHistory As bChangeHistory
            Dim itemno As Short
            Dim tBranchcode As Integer
            Dim tInsScheme As Short
            Dim tInsGLAcno As Double
            Dim tInsNodalBrGLAcno As Double
            Dim tInsNodalLinkBrGLAcno As Double

            ' itemno stays 1 for every entry in the batch.
            itemno = 1

            WorkingDate = FetchWorkingDate(Branchcode)

            Dim bRunningNumbers As New bRunningNumbers
            ' A batch number is drawn on every update, even when no field differs.
            triggerAuto = bRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                ' Null columns are read as 0, so a null stored value and a property of 0 count as
                ' equal and log nothing.
                tBranchcode = IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode"))
                tInsScheme = IIf(IsDBNull(.Rows(0).Item("InsScheme")) = True, 0, .Rows(0).Item("InsScheme"))
                tInsGLAcno = IIf(IsDBNull(.Rows(0).Item("InsGLAcno")) = True, 0, .Rows(0).Item("InsGLAcno"))
                tInsNodalBrGLAcno = IIf(IsDBNull(.Rows(0).Item("InsNodalBrGLAcno")) = True, 0, .Rows(0).Item("InsNodalBrGLAcno"))
                tInsNodalLinkBrGLAcno = IIf(IsDBNull(.Rows(0).Item("InsNodalLinkBrGLAcno")) = True, 0, .Rows(0).Item("InsNodalLinkBrGLAcno"))
            End With

            bChangeHistory = New bChangeHistory

            If tBranchcode <> Branchcode Then
                bAnyChanges = True
                bChangeHistory.AddChanges(Branchcode, triggerAuto, "InsuranceAcMapping", "Branchcode", tBranchcode, "Old Branchcode: " & tBranchcode, Branchcode, "New Branchcode: " & Branchcode, 0, 0, _
                                         WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, 0, Val(itemno), Nothing)
            End If

            If tInsScheme <> InsScheme Then
                bAnyChanges = True
                bChangeHistory.AddChanges(Branchcode, triggerAuto, "InsuranceAcMapping", "InsScheme", tInsScheme, "Old InsScheme: " & tInsScheme, InsScheme, "New InsScheme: " & InsScheme, 0, 0, _
                                         WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, 0, Val(itemno), Nothing)
            End If

            If tInsGLAcno <> InsGLAcno Then
                bAnyChanges = True
                bChangeHistory.AddChanges(Branchcode, triggerAuto, "InsuranceAcMapping", "InsGLAcno", tInsGLAcno, "Old InsGLAcno: " & tInsGLAcno, InsGLAcno, "New InsGLAcno: " & InsGLAcno, 0, 0, _
                                         WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, 0, Val(itemno), Nothing)
            End If

            If tInsNodalBrGLAcno <> InsNodalBrGLAcno Then
                bAnyChanges = True
                bChangeHistory.AddChanges(Branchcode, triggerAuto, "InsuranceAcMapping", "InsNodalBrGLAcno", tInsNodalBrGLAcno, "Old InsNodalBrGLAcno: " & tInsNodalBrGLAcno, InsNodalBrGLAcno, "New InsNodalBrGLAcno: " & InsNodalBrGLAcno, 0, 0, _
                                         WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, 0, Val(itemno), Nothing)
            End If

            If tInsNodalLinkBrGLAcno <> InsNodalLinkBrGLAcno Then
                bAnyChanges = True
                bChangeHistory.AddChanges(Branchcode, triggerAuto, "InsuranceAcMapping", "InsNodalLinkBrGLAcno", tInsNodalLinkBrGLAcno, "Old InsNodalLinkBrGLAcno: " & tInsNodalLinkBrGLAcno, InsNodalLinkBrGLAcno, "New InsNodalLinkBrGLAcno: " & InsNodalLinkBrGLAcno, 0, 0, _
                                         WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, 0, Val(itemno), Nothing)
            End If

        Catch exc As Exception
            Throw LANVOVEXError(exc, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Both filters default to 0 and are passed to the data class unchanged. Its table is returned
    ''' as is, and rsMain and the properties are left alone.
    ''' </summary>
    Public Function GetList(Optional ByVal pBranchCode As Short = 0, Optional ByVal pInsScheme As Short = 0) As DataTable
        Dim dInsuranceAcMapping As dInsuranceAcMapping
        Dim rsGetList As DataTable
        Try
            dInsuranceAcMapping = New dInsuranceAcMapping
            rsGetList = dInsuranceAcMapping.GetList(pBranchCode, pInsScheme)
            GetList = rsGetList

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", gModuleName)
        Finally
            dInsuranceAcMapping = Nothing
            rsGetList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the current Auto_Renamed value, so the record must be loaded or the key set
    ''' first. Neither the properties nor rsMain are cleared afterwards.
    ''' </summary>
    Public Function DeleteRecord() As Boolean
        Dim dInsuranceAcMapping As dInsuranceAcMapping
        Try
            dInsuranceAcMapping = New dInsuranceAcMapping
            DeleteRecord = dInsuranceAcMapping.DeleteRecord(Auto_Renamed)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "DeleteRecord", gModuleName)
        Finally
            dInsuranceAcMapping = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up a record by branch and scheme instead of Auto. The data-class GetRecord gets 0 as
    ''' the key, together with the table's select text plus a where clause built from the two
    ''' numbers. Like GetRecord, it fills the properties from row 0 and returns True only when a row
    ''' comes back, so a later update works on that row.
    ''' </summary>
    Public Function GetRecordNew(ByVal pBranchCode As Short, ByVal pInsScheme As Short) As Boolean
        Dim dInsuranceAcMapping As dInsuranceAcMapping
        Try
            dInsuranceAcMapping = New dInsuranceAcMapping
            rsMain = dInsuranceAcMapping.GetRecord(0, dbHelper.GetSelectQuery("InsuranceAcMapping") & " where BranchCode = " & pBranchCode & " and InsScheme = " & pInsScheme)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecordNew = True
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecordNew", gModuleName)
        Finally
            dInsuranceAcMapping = Nothing
        End Try
    End Function

End Class
