' Keeps one RTGS holiday row, keyed by its date, in properties and moves it to and from the
' dRTGSHolidayMaster data class. GetRecord loads a date's row into the properties.
' InsertUpdateRecord re-reads the row for HolidayDate, chooses insert or update by whether a row
' came back, writes the properties over row 0 and saves the table. On update, RecordChanges first
' logs each changed Description, Status or RTGSType to bChangeHistory under one batch ID; on
' insert, a single history entry is added after the save. rsMain is shared by these steps, so the
' fetch must come before RecordChanges and FillRs.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bRTGSHolidayMaster
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRTGSHolidayMaster"

    Private mvarDate As Date
    Private mvarDescription As String
    ''' <summary>
    ''' Held as Decimal while Entry_Operator is typed String; Option Strict Off converts implicitly
    ''' on each get and set.
    ''' </summary>
    Private mvarOperator As Decimal
    Private mvarEntryDate As Object
    Private mvarStatus As Integer
    Private mvarEntryNode As Integer
    Private mvarRTGSType As Integer

    Private rsMain As DataTable

    Public mLcControl As bRTGSHolidayMaster
    Public ErrorStr As String

    ''' <summary>
    ''' Batch number drawn in RecordChanges and shared by every AddChanges call made during that
    ''' update.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges when a compared field differs; nothing here sets it back, so it
    ''' stays True for the life of the object.
    ''' </summary>
    Private bDataChanged As Boolean
    Property HolidayDate() As Date
        Get
            HolidayDate = mvarDate
        End Get
        Set(ByVal Value As Date)
            mvarDate = Value
        End Set
    End Property
    Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    Property Entry_Operator() As String
        Get
            Entry_Operator = mvarOperator
        End Get
        Set(ByVal Value As String)
            mvarOperator = Value
        End Set
    End Property
    Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property
    Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property
    Property RTGSType() As Integer
        Get
            RTGSType = mvarRTGSType
        End Get
        Set(ByVal Value As Integer)
            mvarRTGSType = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties; null text and numbers become an empty string or
    ''' 0, and a non-date EntryDate becomes DBNull. rsMain must hold a row, which GetRecord checks
    ''' first.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                HolidayDate = IIf(Not IsDate(.Rows(0)("HolidayDate")), "", .Rows(0)("HolidayDate"))
                Description = IIf(IsDBNull(.Rows(0)("Description")), "", .Rows(0)("Description"))
                Entry_Operator = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                EntryDate = IIf(Not IsDate(.Rows(0)("EntryDate")), DBNull.Value, .Rows(0)("EntryDate"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                RTGSType = IIf(IsDBNull(.Rows(0)("RTGSType")), 0, .Rows(0)("RTGSType"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites row 0 of rsMain from the properties; on insert that is the new row just added,
    ''' since the fetched table was empty. Zero or empty values become DBNull, e.g. an RTGSType of 0
    ''' is stored as null.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("HolidayDate") = IIf(Not IsDate(HolidayDate), DBNull.Value, HolidayDate)
                .Rows(0)("Description") = IIf(Description = "", DBNull.Value, Description)
                .Rows(0)("Operator") = IIf(Entry_Operator = 0, DBNull.Value, Entry_Operator)
                .Rows(0)("EntryDate") = IIf(Not IsDate(EntryDate), DBNull.Value, EntryDate)
                ' Status is always written as 0, regardless of the Status property.
                .Rows(0)("Status") = 0
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0)("RTGSType") = IIf(RTGSType = 0, DBNull.Value, RTGSType)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and fills the properties when a row exists for the date; otherwise the default
    ''' False comes back and the properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal pHolidayDate As Date) As Boolean
        Dim rsTemp As CBSData.dRTGSHolidayMaster
        Try
            rsTemp = New CBSData.dRTGSHolidayMaster
            rsMain = rsTemp.GetRecord(pHolidayDate)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()

                GetRecord = True
                Exit Function
            End If

            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord() As Boolean
        Dim rsTemp As CBSData.dRTGSHolidayMaster
        Try
            Dim DU As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum
            Dim rsTemprow As DataRow
            Try
                rsTemp = New CBSData.dRTGSHolidayMaster
                ' Fetched by the HolidayDate property, not a parameter, so it must be set before
                ' calling; this same table is then edited and saved.
                rsMain = rsTemp.GetRecord(HolidayDate)

                If rsMain.Rows.Count = 0 Then
                    DU = DataUpdateEnum.Insert
                    rsTemprow = rsMain.NewRow
                    rsMain.Rows.Add(rsTemprow)
                Else
                    rsTemprow = rsMain.Rows(0)
                    DU = DataUpdateEnum.Update
                End If

                ' RecordChanges must run before FillRs, because it reads the stored values in row
                ' 0 to compare with the properties, and FillRs overwrites them.
                If DU = DataUpdateEnum.Update Then
                    RecordChanges()
                End If
                FillRs()

                InsertUpdateRecord = rsTemp.InsertUpdateRecord(rsMain)

                If DU = DataUpdateEnum.Insert Then
                    ' Record New Record in Change History

                    Dim lBatchBy As Integer
                    ' The next auto number minus one is used as the new row's key in the history
                    ' entry; a next value of 42 logs the row as 41.
                    lBatchBy = rsTemp.GetNextAutoNo("RTGSHolidayMaster", "Auto") - 1
                    ADDChangeHistory(9999, "RTGSHolidayMaster", "Auto", lBatchBy, "New Holiday " & lBatchBy & "-" & HolidayDate & "-" & Status, lBatchBy, Status, CInt(Entry_Operator), CInt(Entry_Operator), 1, EntryNode, lBatchBy, 0, HolidayDate, EntryNode, 0)

                End If

                Exit Function
            Catch ex As Exception
                Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
            End Try
        Finally
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A positive affected count from the data class gives True; zero or less gives False
    ''' explicitly.
    ''' </summary>
    Public Function DeleteRecord(ByVal pHolidayDate As Date) As Boolean
        Dim rsTemp As CBSData.dRTGSHolidayMaster
        Try
            rsTemp = New CBSData.dRTGSHolidayMaster
            If rsTemp.DeleteRecord(pHolidayDate) > 0 Then
                DeleteRecord = True
                Exit Function
            End If
            DeleteRecord = False
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares the stored Description, Status and RTGSType in row 0 with the properties and writes
    ''' one change entry per difference, all under a fresh batch ID. The value from FetchWorkingDate
    ''' is passed to each AddChanges call.
    ''' </summary>
    Private Sub RecordChanges()

        Try

            Dim Old As Object
            Old = FetchWorkingDate(9999)

            Dim objAlpha As New bRunningNumbers
            ' A new batch number is drawn on every update, even when no field turns out to differ.
            iBatchID = objAlpha.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain

                Dim rsTemp As bChangeHistory
                rsTemp = New bChangeHistory

                ' The stored value goes through GetShortValue before the comparison; Status and
                ' RTGSType are compared the same way.
                If (GetShortValue(rsMain.Rows(0)("Description"))) <> Description Then
                    bDataChanged = True
                    rsTemp.AddChanges(9999, iBatchID, "RTGSHolidayMaster", "Description", GetShortValue(rsMain.Rows(0)("Description")), "Old Description : " & GetShortValue(rsMain.Rows(0)("Description")), Description, "New Description: " & Description, rsMain.Rows(0)("Auto"), Status, Old, Entry_Operator, Entry_Operator, 1, EntryNode, HolidayDate, rsMain.Rows(0)("Auto"), Status, , EntryNode)
                End If


                If (GetShortValue(rsMain.Rows(0)("Status"))) <> Status Then
                    bDataChanged = True
                    rsTemp.AddChanges(9999, iBatchID, "RTGSHolidayMaster", "Status", GetShortValue(rsMain.Rows(0)("Status")), "Old Status : " & GetShortValue(rsMain.Rows(0)("Status")), Status, "New Status: " & Status, Status, 0, Old, Entry_Operator, Entry_Operator, 1, EntryNode, DBNull.Value, Status, 0, Nothing, Nothing)
                End If
                If (GetShortValue(rsMain.Rows(0)("RTGSType"))) <> RTGSType Then
                    bDataChanged = True
                    rsTemp.AddChanges(9999, iBatchID, "RTGSHolidayMaster", "RTGSType", GetShortValue(rsMain.Rows(0)("RTGSType")), "Old RTGSType : " & GetShortValue(rsMain.Rows(0)("RTGSType")), RTGSType, "New RTGSType: " & RTGSType, RTGSType, 0, Old, Entry_Operator, Entry_Operator, 1, EntryNode, DBNull.Value, RTGSType, 0, Nothing, Nothing)
                End If

                ' RTGSType is written here with the same rule FillRs uses, so 0 becomes DBNull
                ' either way.
                .Rows(0)("RTGSType") = IIf(RTGSType = 0, DBNull.Value, RTGSType)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub

End Class
