' Holds one record keyed by a Short Code with two text fields, Descr and shortDescr. GetRecord
' loads the row through dActioncode into rsMain and copies it into the properties.
' InsertUpdateRecord writes the properties back into row 0 and passes the whole table to the data
' layer. rsMain carries state between these calls: an insert replaces its rows with one new row,
' while an update first compares the loaded row with the properties and logs each differing text
' field through bChangeHistory under a fresh batch number. Zero and empty strings become DBNull
' when written and come back as 0 or an empty string when read.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData


Public Class bActioncode : Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bActioncode"
    'local variables to hold property values
    Private mvarCode As Short
    Private mvarDescr As String
    Private mvarshortDescr As String

    'local variable to hold the result from CBS Data layer call
    Private rsMain As DataTable

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '// holds the BO error string
    Public ErrorStr As String
    ''' <summary>
    ''' Set to True by RecordChanges when Descr or shortDescr differs from the loaded row; nothing
    ''' in this class sets it back to False.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Public so callers can read the change-history batch number drawn for the latest update;
    ''' every update overwrites it, even when nothing changed.
    ''' </summary>
    Public iBatchID As Integer
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    Public Property shortDescr() As String
        Get
            shortDescr = mvarshortDescr
        End Get
        Set(ByVal Value As String)
            mvarshortDescr = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, reading DBNull as 0 or an empty string. It needs
    ''' at least one row: with an empty table, the Rows(0) access throws and is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
                shortDescr = IIf(IsDBNull(.Rows(0).Item("shortDescr")), "", .Rows(0).Item("shortDescr"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties on row 0. Code 0 and empty strings are stored as DBNull, so a
    ''' Descr of "" is saved as DBNull and reads back as "".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Rows(0).Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                .Rows(0).Item("shortDescr") = IIf(shortDescr = "", DBNull.Value, shortDescr)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Name: GetRecord
    'Parameters: Primary Key    
    'Purpose : Instantiate a data object, 
    '          call the GetRecord method in the CBSData
    '          fill data from the record set
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Public Function GetRecord(ByRef pCode As Short) As Boolean

        Dim bAns As Boolean

        Try

            Dim objData As New CBSData.dActioncode
            rsMain = objData.GetRecord(pCode, "")
            ' With no rows, the method returns False and the properties keep their earlier values,
            ' but rsMain now holds the empty result.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                bAns = True
                Return bAns
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return bAns

    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Dim objData As CBSData.dActioncode
        Dim bAns As Boolean
        Dim rw As DataRow

        Try
            objData = New CBSData.dActioncode


            ' With no loaded row there is nothing to compare or update, so the stored row for the
            ' current Code is fetched. GetRecord assigns rsMain itself, which replaces the empty
            ' table created here.
            If rsMain Is Nothing Then
                rsMain = New DataTable

                'Make sure the existing record is loaded in rsMain
                GetRecord(Code)
            End If

            ' FillRs writes Rows(0), so an insert first clears any earlier row from rsMain.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rw = rsMain.NewRow
                rsMain.Rows.Add(rw)
            Else
                ' RecordChanges reads the old values from row 0, so it must run before FillRs
                ' overwrites that row with the property values.
                RecordChanges()
            End If

            FillRs()

            ' The data layer receives the whole table, and its Boolean result is returned
            ' unchanged.
            bAns = objData.InsertUpdateRecord(rsMain)
            objData = Nothing

            InsertUpdateRecord = bAns

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList() As DataTable

        Dim dsMain As DataTable
        Try
            Dim dtData As New dActioncode
            ' Passes the data layer's list through; rsMain and the properties are not touched.
            dsMain = dtData.GetList

            Return dsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function AutoNo() As Integer

        Dim objData As dActioncode
        Try
            objData = New dActioncode()

            ' Returns the data layer's number as is; this object's state is unchanged.
            AutoNo = objData.AutoNo


        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works on a local table, so unlike GetRecord it leaves rsMain and the properties as they
    ''' were. It returns True only for a non-Nothing table with at least one row.
    ''' </summary>
    Public Function IsExisting(ByVal pCode As Short) As Boolean

        Dim rsLocal As DataTable
        Dim objData As dActioncode

        Try
            objData = New dActioncode()

            rsLocal = objData.GetRecord(pCode, "")
            If rsLocal Is Nothing Then
                IsExisting = False
                Exit Function
            ElseIf rsLocal.Rows.Count = 0 Then
                IsExisting = False
            Else
                IsExisting = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsExisting", gModuleName)
        End Try

    End Function
    Private Sub RecordChanges()
        Dim xDate As Object
        Dim eErrCode As Short = 0
        Dim cChangeLog As bChangeHistory
        Dim CORRECTION As Short = 9999
        Dim CONTROLNUMBER As Short = 1
        Dim Temp_Code As Integer
        Dim Temp_Descr As String
        Dim Temp_shortDescr As String

        Try
            ' Both the working date for correction code 9999 and a new batch number are fetched on
            ' every call, before any comparison, so a batch number is used even when no field
            ' differs.
            xDate = FetchWorkingDate(CORRECTION)
            iBatchID = GetCorrectionBatchID()

            With rsMain
                ' The old values come from row 0 as loaded, with DBNull read as 0 or "", the same
                ' way FillProperties reads them, so an unchanged empty field compares equal.
                Temp_Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Temp_Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
                Temp_shortDescr = IIf(IsDBNull(.Rows(0).Item("shortDescr")), "", .Rows(0).Item("shortDescr"))
            End With

            cChangeLog = New bChangeHistory

            ' Only the two text fields are compared; Code is logged as the record key. Example:
            ' stored Descr "Cash" and property "Cash deposit" give one AddChanges call with old
            ' "Cash", new "Cash deposit", this Code, xDate and iBatchID.
            If Temp_Descr <> Descr Then
                bDataChanged = True
                cChangeLog.AddChanges(CORRECTION, iBatchID, "ActionCode", "Descr", CStr(Temp_Descr), "Old Descr : " & Temp_Descr, CStr(Descr), "New Descr : " & Descr, Code, 0, xDate, 0, 0, 0, 0, DBNull.Value, eErrCode, 0, Val(CStr(CONTROLNUMBER)), vbNullString)
            End If

            If Temp_shortDescr <> shortDescr Then
                bDataChanged = True
                cChangeLog.AddChanges(CORRECTION, iBatchID, "ActionCode", "shortDescr", CStr(Temp_shortDescr), "Old shortDescr : " & Temp_shortDescr, CStr(shortDescr), "New shortDescr : " & shortDescr, Code, 0, xDate, 0, 0, 0, 0, DBNull.Value, eErrCode, 0, Val(CStr(CONTROLNUMBER)), vbNullString)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub

    Private Function GetCorrectionBatchID() As Integer

        Dim cRNo As bRunningNumbers

        cRNo = New bRunningNumbers

        Try
            ' Takes the next number from the ChangeHistoryBatchID running sequence through
            ' bRunningNumbers.
            GetCorrectionBatchID = cRNo.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try

    End Function

End Class
