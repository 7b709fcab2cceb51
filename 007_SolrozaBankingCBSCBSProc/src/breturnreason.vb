' Business object for a cheque return reason: it loads one record by code through dReturnReason,
' exposes its columns as properties, writes edits back, and on update logs each changed field to
' change history. GetRecord fills rsMain and copies row 0 into the properties. InsertUpdateRecord
' fetches a table when inserting and, when updating, records changes against the still-unmodified
' row. It then lets FillRs overwrite that row and passes the table to the data layer. The language
' stored on save comes from the thread's UI culture rather than the LangId property. GetList and
' GetCTSReturnReasonList pass straight through to the data layer.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class breturnreason
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.breturnreason"

    Private mvarCode As Short
    Private mvarreasonhead As String
    Private mvarLangId As String
    Private mvarsubpatternNo As String

    ''' <summary>
    ''' Operator and node identifiers copied into every change-history entry, so set them before an
    ''' update.
    ''' </summary>
    Public Operator_Renamed As Integer
    Public NodeId As Integer

    ''' <summary>
    ''' Starts as an empty table, so it is not Nothing even before the first GetRecord.
    ''' </summary>
    Private rsMain As New DataTable
    Private dr As DataRow

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property

    Public Property reasonhead() As String
        Get
            reasonhead = mvarreasonhead
        End Get
        Set(ByVal Value As String)
            mvarreasonhead = Value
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

    Public Property subpatternNo() As String
        Get
            subpatternNo = mvarsubpatternNo
        End Get
        Set(ByVal Value As String)
            mvarsubpatternNo = Value
        End Set
    End Property
#Region "Class methods and functions"

    Private Sub FillProperties()
        Dim objCurrentThreadCulture As System.Globalization.CultureInfo
        Dim strCulture As String = ""

        'Get the Current Culture of the Thread

        objCurrentThreadCulture = System.Threading.Thread.CurrentThread.CurrentUICulture

        ' Get the name of the Current Culture
        strCulture = objCurrentThreadCulture.TextInfo.CultureName

        Try
            ' Reads the first row only; a null code becomes 0 and null text columns become empty
            ' strings.
            With rsMain
                Code = IIf(IsDBNull(.Rows(0).Item("code")) = True, 0, .Rows(0).Item("code"))
                reasonhead = IIf(IsDBNull(.Rows(0).Item("reasonhead")) = True, "", .Rows(0).Item("reasonhead"))
                LangId = IIf(IsDBNull(.Rows(0).Item("LangId")) = True, "", .Rows(0).Item("LangId"))
                subpatternNo = IIf(IsDBNull(.Rows(0).Item("subpatternNo")) = True, "", .Rows(0).Item("subpatternNo"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Dim objCurrentThreadCulture As System.Globalization.CultureInfo
        Dim strCulture As String = ""

        'Get the Current Culture of the Thread

        objCurrentThreadCulture = System.Threading.Thread.CurrentThread.CurrentUICulture

        ' Get the name of the Current Culture
        strCulture = objCurrentThreadCulture.TextInfo.CultureName

        Try

            With rsMain
                ' Empty text is stored as DBNull. LangId is taken from the UI culture name, such
                ' as en-US, not from the LangId property. subpatternNo is joined with an empty
                ' string before trimming, so a Nothing or all-space value also becomes DBNull.
                ' Code is not written here.
                .Rows(0).Item("reasonhead") = IIf(reasonhead = "", System.DBNull.Value, reasonhead)
                .Rows(0).Item("LangId") = IIf(strCulture = "", System.DBNull.Value, strCulture)
                .Rows(0).Item("subpatternNo") = IIf((subpatternNo & "").Trim = "", System.DBNull.Value, subpatternNo)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal iCode As Short) As Boolean
        Dim dReturnReason As New dReturnReason

        Try

            dReturnReason = New dReturnReason
            rsMain = dReturnReason.GetRecord(iCode, Nothing)

            ' With no row it exits early, returning the default False and leaving the properties
            ' unchanged.
            If rsMain.Rows.Count = 0 Then Exit Function

            FillProperties()

            GetRecord = True
            dReturnReason = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim Retval As Boolean
        Dim dReturnReason As New dReturnReason

        Try
            ' For an insert the table is rebuilt by fetching the current Code, which gives rsMain
            ' its columns. If a record with that code exists, FillProperties copies it over the
            ' values the caller set.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable()
                Call GetRecord(Code)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' RecordChanges must run before FillRs, because it reads the old values from row
                ' 0, which FillRs then overwrites.
                dr = rsMain.Rows(0)
                Call RecordChanges()
            End If
            Call FillRs()

            Retval = dReturnReason.InsertUpdateRecord(rsMain)

            dReturnReason = Nothing

            If Retval = True Then

            End If
            InsertUpdateRecord = Retval
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Private Sub RecordChanges()
        Dim ChangeOccured As Boolean
        Dim Ref As Integer
        Dim EffDate As Object
        Dim objChangeHistory As bChangeHistory
        Dim strNewreasonhead As String
        Dim strNewLangId As String


        Dim DefaultLang As Integer

        Try

            ' Trimmed, upper-cased comparison: "en-us " gives DefaultLang 0, "fr-FR" gives 1.
            If (LangId & "").Trim.ToUpper() = "EN-US" Then
                DefaultLang = 0
            Else
                DefaultLang = 1
            End If

            ' One working date and one batch number serve every entry of this call. The number is
            ' drawn before any comparison, so it is consumed even when nothing changed.
            EffDate = FetchWorkingDate(9999)

            Dim objRunningNumbers As New bRunningNumbers
            Ref = CInt(objRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))

            With rsMain
                ' strNewreasonhead and strNewLangId hold the values still in the row, which are
                ' passed to AddChanges as the old values while the properties supply the new ones.
                strNewreasonhead = IIf(IsDBNull(.Rows(0).Item("reasonhead")) = True, "", .Rows(0).Item("reasonhead"))
                strNewLangId = IIf(IsDBNull(.Rows(0).Item("LangId")) = True, "", .Rows(0).Item("LangId"))

                objChangeHistory = New bChangeHistory

                If strNewreasonhead <> reasonhead Then
                    ChangeOccured = True
                    objChangeHistory.AddChanges(9999, Ref, "ReturnReason", "reasonhead", strNewreasonhead, "Old reasonhead: " & strNewreasonhead, reasonhead, "New reasonhead: " & reasonhead, 0, 0, EffDate, Operator_Renamed, 0, 0, NodeId, DBNull.Value, mvarCode, DefaultLang, 0, Nothing)
                End If

                If strNewLangId <> LangId Then
                    ChangeOccured = True
                    objChangeHistory.AddChanges(9999, Ref, "ReturnReason", "LangId", strNewLangId, "Old LangId: " & strNewLangId, LangId, "New LangId: " & LangId, 0, 0, EffDate, Operator_Renamed, 0, 0, NodeId, DBNull.Value, mvarCode, DefaultLang, 0, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

    Public Function GetList(ByRef intListOpt As myListOptions) As DataTable
        Dim dReturnReason As dReturnReason
        Try

            dReturnReason = New dReturnReason
            dReturnReason = New dReturnReason
            ' A missing option falls back to myListOptions.ALL.
            If IsNothing(intListOpt) Then
                GetList = dReturnReason.GetList(myListOptions.ALL)
            Else
                GetList = dReturnReason.GetList(intListOpt)
            End If

            dReturnReason = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    Public Function GetCTSReturnReasonList() As DataTable
        Dim CTSResponseCodesd As dReturnReason = New dReturnReason
        Try

            GetCTSReturnReasonList = CTSResponseCodesd.GetCTSReturnReasonList()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCTSReturnReasonList", g_modName)
        Finally
            ' Releases the reference whether the call succeeds or fails.
            CTSResponseCodesd = Nothing
        End Try
    End Function

#End Region


End Class
