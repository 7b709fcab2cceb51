' Business object for one alert record (alert type, e-mail address, mobile number, CC, BCC and
' status), read and written through dALERTMaster. GetRecord loads a DataTable into rsMain and
' copies its first row into the properties; InsertUpdateRecord writes the properties back into
' that row and hands the table to the data layer. rsMain is shared state between calls: on update,
' RecordChanges compares the loaded row with the edited properties, so GetRecord for the same key
' must run first. Inserts reload the table, append a row, save, then log a creation entry. Every
' failure is rethrown through LANVOVEXError with the method and module names.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bAlertMaster : Inherits BusinessCommon

    ''' <summary>
    ''' Passed to every LANVOVEXError call so wrapped exceptions identify this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAlertMaster"

    ''' <summary>
    ''' Record key: GetRecord receives it as pAuto, and the change-history calls pass it to identify
    ''' the record.
    ''' </summary>
    Private mvarAuto As Int32
    Private mvarAlertType As Short     ''   AlertType
    Private mvareMailId As String      ''   eMailId
    Private mvarMobileNumber As String ''   MobileNumber
    Private mvarEmailCC As String      ''   EmailCC
    Private mvareMailBCC As String     ''   eMailBCC
    Private mvarstatus As Short        ''   status
    ''' <summary>
    ''' Stored as Int32 but exposed through the Short-typed opr property, so values pass through the
    ''' Short range.
    ''' </summary>
    Private mvaropr As Int32           ''   Opr
    Private mvarentrynode As Int32     ''   EntryNode
    ''' <summary>
    ''' Set to "Record Not Found" by GetRecord when no row comes back, and cleared at the start of
    ''' InsertUpdateRecord.
    ''' </summary>
    Public message As String
    Public AddEdit As AcAddEditEnum

    Public Property Auto() As Int32
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property

    Public Property AlertType() As Short
        Get
            AlertType = mvarAlertType
        End Get
        Set(ByVal Value As Short)
            mvarAlertType = Value
        End Set
    End Property

    Public Property eMailId() As String
        Get
            eMailId = mvareMailId
        End Get
        Set(ByVal Value As String)
            mvareMailId = Value
        End Set
    End Property

    Public Property MobileNumber() As String
        Get
            MobileNumber = mvarMobileNumber
        End Get
        Set(ByVal Value As String)
            mvarMobileNumber = Value
        End Set
    End Property

    Public Property EmailCC() As String
        Get
            EmailCC = mvarEmailCC
        End Get
        Set(ByVal Value As String)
            mvarEmailCC = Value
        End Set
    End Property

    Public Property eMailBCC() As String
        Get
            eMailBCC = mvareMailBCC
        End Get
        Set(ByVal Value As String)
            mvareMailBCC = Value
        End Set
    End Property

    Public Property status() As Short
        Get
            status = mvarstatus
        End Get
        Set(ByVal Value As Short)
            mvarstatus = Value
        End Set
    End Property

    Public Property opr() As Short
        Get
            opr = mvaropr
        End Get
        Set(ByVal Value As Short)
            mvaropr = Value
        End Set
    End Property

    Public Property EntryNode() As Int32
        Get
            EntryNode = mvarentrynode
        End Get
        Set(ByVal Value As Int32)
            mvarentrynode = Value
        End Set
    End Property

    ''' <summary>
    ''' Table from the last GetRecord call; only Rows(0) is read or written by FillProperties,
    ''' FillRs and RecordChanges.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Copies Rows(0) into the properties, turning DBNull into 0 for numeric columns and "" for
    ''' text columns, so a null status is read as 0. An empty table makes Rows(0) fail, and that
    ''' failure is wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                AlertType = IIf(IsDBNull(.Rows(0).Item("AlertType")), 0, .Rows(0).Item("AlertType"))
                eMailId = IIf(IsDBNull(.Rows(0).Item("eMailId")), "", .Rows(0).Item("eMailId"))
                MobileNumber = IIf(IsDBNull(.Rows(0).Item("MobileNumber")), "", .Rows(0).Item("MobileNumber"))
                EmailCC = IIf(IsDBNull(.Rows(0).Item("EmailCC")), "", .Rows(0).Item("EmailCC"))
                eMailBCC = IIf(IsDBNull(.Rows(0).Item("eMailBCC")), "", .Rows(0).Item("eMailBCC"))
                status = IIf(IsDBNull(.Rows(0).Item("status")), 0, .Rows(0).Item("status"))
                opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes every property into Rows(0) of rsMain, ready for the data
    ''' layer to save.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = Auto
                .Rows(0).Item("AlertType") = AlertType
                .Rows(0).Item("eMailId") = eMailId
                .Rows(0).Item("MobileNumber") = MobileNumber
                .Rows(0).Item("EmailCC") = EmailCC
                .Rows(0).Item("eMailBCC") = eMailBCC
                .Rows(0).Item("status") = status
                .Rows(0).Item("Opr") = opr
                .Rows(0).Item("EntryNode") = EntryNode
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer result whether or not a row is found. The nonzero row
    ''' count converts to True; zero rows leave the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int32) As Boolean
        Try
            Dim pdAlertMaster As New dALERTMaster
            rsMain = pdAlertMaster.GetRecord(pAuto, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            Else
                message = "Record Not Found"
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Update order matters: RecordChanges must read the old values still in rsMain before FillRs
    ''' overwrites them with the properties. The return value is whatever the data layer's
    ''' InsertUpdateRecord reports.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        message = ""
        Try
            Dim pdAlertMaster As New dALERTMaster
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain for key 0 and clears the "Record Not Found" message this usually
                ' leaves. FillRs later writes to Rows(0), which is the appended row only when this
                ' lookup returns no rows.
                Call GetRecord(0)
                message = ""
                Dim pRowsNew As DataRow
                pRowsNew = rsMain.NewRow
                rsMain.Rows.Add(pRowsNew)
            End If
            If UpdateMode = DataUpdateEnum.Update Then
                ' Needs rsMain to still hold the row loaded by an earlier GetRecord for this
                ' record.
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = pdAlertMaster.InsertUpdateRecord(rsMain)
            ' Reads the row back after saving, so the properties, and the Auto used in the insert
            ' history entry below, reflect the row as it stands after the data layer call.
            FillProperties()
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Inserts get a single "New Alert" history entry; updates are logged field by
                ' field in RecordChanges instead.
                ADDChangeHistory(9999, "AlertMaster", "Auto", Auto, "New Alert " & Auto, Auto, 0, opr, opr, 1, EntryNode, Auto, 0, Nothing, EntryNode, 0)
            End If
            pdAlertMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's list straight through without touching rsMain or the properties.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim pdAlertMaster As New dALERTMaster

            GetList = pdAlertMaster.GetList()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' One batch number per RecordChanges call, so all field changes from one update share it.
    ''' </summary>
    Dim iBatchID As Int32
    ''' <summary>
    ''' Set to True whenever RecordChanges finds a field that differs from the stored row.
    ''' </summary>
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' Logs one change-history entry for each field whose stored value differs from its property.
    ''' Only AlertType, eMailId, MobileNumber, EmailCC, eMailBCC and status are compared; Auto, opr
    ''' and EntryNode are not.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            ' Fetched once and shared by every entry in this batch.
            Dim wrkDate As Object = FetchWorkingDate(9999)
            ' A batch number is drawn even when no field turns out to differ.
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                Dim BAH As New bChangeHistory
                If GetShortValue(rsMain.Rows(0).Item("AlertType")) <> AlertType Then
                    bDataChanged = True
                    BAH.AddChanges(9999, iBatchID, "AlertMaster", "AlertType",
                CInt(GetShortValue(rsMain.Rows(0).Item("AlertType"))),
                "Old AlertType : " & CInt(GetShortValue(rsMain.Rows(0).Item("AlertType"))),
                CInt(AlertType), "New AlertType: " & CInt(AlertType), Auto, 0, wrkDate, opr,
                opr, 1, EntryNode, System.DBNull.Value, Auto, 0, Nothing, EntryNode)
                End If
                If rsMain.Rows(0).Item("eMailId").ToString.Trim <> CStr(eMailId & "").Trim Then
                    bDataChanged = True
                    BAH.AddChanges(9999, iBatchID, "AlertMaster", "eMailId",
                rsMain.Rows(0).Item("eMailId").ToString.Trim,
                "Old eMailId : " & rsMain.Rows(0).Item("eMailId").ToString.Trim,
                CStr(eMailId & "").Trim, "New eMailId: " & CStr(eMailId & "").Trim, Auto, 0, wrkDate, opr,
                opr, 1, EntryNode, System.DBNull.Value, Auto, 0, Nothing, EntryNode)
                End If
                If rsMain.Rows(0).Item("MobileNumber").ToString.Trim <> CStr(MobileNumber & "").Trim Then
                    bDataChanged = True
                    BAH.AddChanges(9999, iBatchID, "AlertMaster", "MobileNumber",
                rsMain.Rows(0).Item("MobileNumber").ToString.Trim,
                "Old MobileNumber : " & rsMain.Rows(0).Item("MobileNumber").ToString.Trim,
                CStr(MobileNumber & "").Trim, "New MobileNumber: " & CStr(MobileNumber & "").Trim, Auto, 0, wrkDate, opr,
                opr, 1, EntryNode, System.DBNull.Value, Auto, 0, Nothing, EntryNode)
                End If
                If rsMain.Rows(0).Item("EmailCC").ToString.Trim <> CStr(EmailCC & "").Trim Then
                    bDataChanged = True
                    BAH.AddChanges(9999, iBatchID, "AlertMaster", "EmailCC",
                rsMain.Rows(0).Item("EmailCC").ToString.Trim,
                "Old EmailCC : " & rsMain.Rows(0).Item("EmailCC").ToString.Trim,
                CStr(EmailCC & "").Trim, "New EmailCC: " & CStr(EmailCC & "").Trim, Auto, 0, wrkDate, opr,
                opr, 1, EntryNode, System.DBNull.Value, Auto, 0, Nothing, EntryNode)
                End If
                If rsMain.Rows(0).Item("eMailBCC").ToString.Trim <> CStr(eMailBCC & "").Trim Then
                    bDataChanged = True
                    BAH.AddChanges(9999, iBatchID, "AlertMaster", "eMailBCC",
                rsMain.Rows(0).Item("eMailBCC").ToString.Trim,
                "Old eMailBCC : " & rsMain.Rows(0).Item("eMailBCC").ToString.Trim,
                CStr(eMailBCC & "").Trim, "New eMailBCC: " & CStr(eMailBCC & "").Trim, Auto, 0, wrkDate, opr,
                opr, 1, EntryNode, System.DBNull.Value, Auto, 0, Nothing, EntryNode)
                End If
                ' Compared as integers; the old and new values are logged as numbers and as "Old
                ' status"/"New status" text.
                If GetShortValue(rsMain.Rows(0).Item("status")) <> CInt(status) Then
                    bDataChanged = True
                    BAH.AddChanges(9999, iBatchID, "AlertMaster", "status",
                CInt(GetShortValue(rsMain.Rows(0).Item("status"))),
                "Old status : " & CInt(GetShortValue(rsMain.Rows(0).Item("status"))),
                CInt(status), "New status: " & CInt(status), Auto, 0, wrkDate, opr,
                opr, 1, EntryNode, System.DBNull.Value, Auto, 0, Nothing, EntryNode)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
