' Maintains external location records keyed by AlphaCode, with a description and language.
' GetRecord loads a table through dExternalLocation into rsMain and copies row 0 into the
' properties. InsertUpdateRecord either appends a new row (insert) or reuses row 0, in which case
' RecordChanges first writes an audit entry when Descr has changed. FillRs then writes the
' properties into the row, and the data layer saves the table.
Option Explicit On
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bExternalLocation
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bExternalLocation"

    Dim mvarAlphaCode As String
    Dim mvarDescr As String
    Dim mvarLangId As String
    ''' <summary>
    ''' Not saved with the record; RecordChanges uses it as the operator on the audit entry.
    ''' </summary>
    Public Operator_Renamed As Integer
    Dim rsMain As New DataTable

    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)
            mvarAlphaCode = Value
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

    Public Property LangId() As String
        Get
            LangId = mvarLangId
        End Get
        Set(ByVal Value As String)
            mvarLangId = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                Me.AlphaCode = IIf(IsDBNull(.Rows(0)("AlphaCode")), "", .Rows(0)("AlphaCode"))
                Me.Descr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))
                Me.LangId = IIf(IsDBNull(.Rows(0)("LangId")), "", .Rows(0)("LangId"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Writes row 0 from the properties, turning empty strings into DBNull. LangId is always stored
    ''' as EN-US whatever the LangId property holds, so its DBNull branch is never taken.
    ''' </summary>
    Private Sub FillRs()
        Try
            Dim strLangId As String = ""
            strLangId = "EN-US"
            With rsMain
                .Rows(0)("AlphaCode") = IIf(Me.AlphaCode = "", System.DBNull.Value, Me.AlphaCode)
                .Rows(0)("Descr") = IIf(Me.Descr = "", System.DBNull.Value, Me.Descr)
                .Rows(0)("LangId") = IIf(strLangId = "", System.DBNull.Value, strLangId)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row is found, after loading it into the properties; otherwise the
    ''' result is False and rsMain holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAlphaCode As String) As Boolean
        Try
            Dim oData As New dExternalLocation
            rsMain = oData.GetRecord(pAlphaCode, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim blnResult As Boolean
            Dim objData As New dExternalLocation
            Dim drNewRow As DataRow
            ' On insert, GetRecord("") refreshes rsMain so the new row gets that table's columns;
            ' the added row becomes row 0 only if that lookup returned no rows.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord("")
                drNewRow = rsMain.NewRow
                rsMain.Rows.Add(drNewRow)
            Else
                drNewRow = rsMain.Rows(0)
                ' Must run before FillRs: it reads the old Descr from row 0, and FillRs then
                ' overwrites it with the new value.
                Call RecordChanges()
            End If

            FillRs()

            blnResult = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
            If blnResult Then

            End If
            InsertUpdateRecord = blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Audits a change to Descr only; no other field is compared.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim ChangeDate As Object
            Dim ChangeNo As Integer
            Dim strOldDesc As String

            Dim blnChanges As Boolean

            ChangeDate = FetchWorkingDate(9999)
            Dim oChange As bChangeHistory
            Dim oRunning As New bRunningNumbers
            ' The batch number is drawn before the comparison, so one is consumed even when Descr
            ' has not changed.
            ChangeNo = oRunning.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                strOldDesc = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))

                '*************************Audit Trail****************************
                'Insert row into TRChanges table for each field that has be found to
                'change
                oChange = New bChangeHistory

                If strOldDesc <> Me.Descr Then
                    blnChanges = True
                    ' Val takes the leading number in AlphaCode, so "12AB" gives 12 and "AB" gives
                    ' 0.
                    oChange.AddChanges(9999, ChangeNo, "ExternalLocation", "Descr", strOldDesc, Me.AlphaCode & " Old Descr: " & strOldDesc, Me.Descr, Me.AlphaCode & " New Descr: " & Me.Descr, 0, 0, ChangeDate, _
                        Me.Operator_Renamed, 0, 0, 0, DBNull.Value, Val(Me.AlphaCode), 0, 0, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)

        End Try
    End Sub

    Public Function GetList() As DataTable
        Dim oData As dExternalLocation
        Try
            oData = New dExternalLocation

            GetList = oData.GetList
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            oData = Nothing

        End Try
    End Function

End Class
