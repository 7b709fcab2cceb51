' Loads, edits and saves one capital note bid record through the data-layer class
' dCapitalNoteBidRec, and passes bid list and form-number checks straight through to it. The
' DataTable rsMain carries the record: GetRecord fills it and copies row 0 into the properties
' with FillProperties. InsertUpdateRecord writes the properties back into row 0 with FillRs, hands
' the whole table to the data layer, and then reloads the properties from row 0. Nulls become 0 or
' "" on the way in, and zeros or empty strings become DBNull on the way out. Every failure is
' rethrown through LANVOVEXError, tagged with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.CBSData
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class bCapitalNoteBidRec
  Inherits BusinessCommon

    ''' <summary>
    ''' Holds the table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord, all of
    ''' which work only on row 0. It stays Nothing until GetRecord or InsertUpdateRecord assigns it.
    ''' GetRecord replaces it outright, so any edits not yet saved in the old table are dropped.
    ''' </summary>
    Dim rsMain As DataTable
    '+++start
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCapitalNoteBidRec"
    '+++end

    'local variable(s) to hold property value(s)
    Private mvarAuto As Integer
	Private mvarCapNoteAuto As Integer
	Private mvarBidderAcno As Double
	Private mvarAmount1 As Decimal
	Private mvarRate1 As Decimal
	Private mvarAmount2 As Decimal
	Private mvarRate2 As Decimal
    ''' <summary>
    ''' Kept as Object rather than Date so the value can pass through GetDateForDB unchanged in both
    ''' directions, in FillProperties and in FillRs.
    ''' </summary>
    Private mvarRecDate As Object
	Private mvarFinalAmount1 As Decimal
	Private mvarFinalRate1 As Decimal
	Private mvarFinalAmount2 As Decimal
	Private mvarFinalRate2 As Decimal
	Private mvarFormNo As String
	Private mvarRemarks As String
	Private mvarStatus As Integer
	Private mvarOperatorId As Integer
	Private mvarSupervisor As Integer
    Private mvarBidEntryDate As Object

    ''' <summary>
    ''' Neither FillProperties nor FillRs reads or writes Auto, so its value comes only from callers
    ''' setting the property.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property CapNoteAuto() As Integer
        Get
            CapNoteAuto = mvarCapNoteAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCapNoteAuto = Value
        End Set
    End Property

    Public Property BidderAcno() As Double
        Get
            BidderAcno = mvarBidderAcno
        End Get
        Set(ByVal Value As Double)
            mvarBidderAcno = Value
        End Set
    End Property

    Public Property Amount1() As Decimal
        Get
            Amount1 = mvarAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount1 = Value
        End Set
    End Property

    Public Property Rate1() As Decimal
        Get
            Rate1 = mvarRate1
        End Get
        Set(ByVal Value As Decimal)
            mvarRate1 = Value
        End Set
    End Property

    Public Property Amount2() As Decimal
        Get
            Amount2 = mvarAmount2
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount2 = Value
        End Set
    End Property

    Public Property Rate2() As Decimal
        Get
            Rate2 = mvarRate2
        End Get
        Set(ByVal Value As Decimal)
            mvarRate2 = Value
        End Set
    End Property

    Public Property RecDate() As Object
        Get
            RecDate = mvarRecDate
        End Get
        Set(ByVal Value As Object)
            mvarRecDate = Value
        End Set
    End Property

    Public Property FinalAmount1() As Decimal
        Get
            FinalAmount1 = mvarFinalAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarFinalAmount1 = Value
        End Set
    End Property

    Public Property FinalRate1() As Decimal
        Get
            FinalRate1 = mvarFinalRate1
        End Get
        Set(ByVal Value As Decimal)
            mvarFinalRate1 = Value
        End Set
    End Property

    Public Property FinalAmount2() As Decimal
        Get
            FinalAmount2 = mvarFinalAmount2
        End Get
        Set(ByVal Value As Decimal)
            mvarFinalAmount2 = Value
        End Set
    End Property

    Public Property FinalRate2() As Decimal
        Get
            FinalRate2 = mvarFinalRate2
        End Get
        Set(ByVal Value As Decimal)
            mvarFinalRate2 = Value
        End Set
    End Property

    Public Property FormNo() As String
        Get
            FormNo = mvarFormNo
        End Get
        Set(ByVal Value As String)
            mvarFormNo = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperatorId
        End Get
        Set(ByVal Value As Integer)
            mvarOperatorId = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property BidEntryDate() As Object
        Get
            BidEntryDate = mvarBidEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarBidEntryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the first row of rsMain into the properties. If rsMain has no rows, Rows(0) throws
    ''' and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataRow

        Try
            rsTemp = rsMain.Rows(0)
            With rsTemp
                With rsMain
                    ' With Option Strict Off, IIf returns Object and the result is converted
                    ' implicitly to the property's type. A DBNull column therefore becomes 0, or
                    ' "" for the string fields, and a stored NULL cannot be told apart from a
                    ' stored zero once loaded.
                    CapNoteAuto = IIf(IsDBNull(rsTemp.Item("CapNoteAuto")), 0, rsTemp.Item("CapNoteAuto"))
                    BidderAcno = IIf(IsDBNull(rsTemp.Item("BidderAcno")), 0, rsTemp.Item("BidderAcno"))
                    Amount1 = IIf(IsDBNull(rsTemp.Item("Amount1")), 0, rsTemp.Item("Amount1"))
                    Rate1 = IIf(IsDBNull(rsTemp.Item("Rate1")), 0, rsTemp.Item("Rate1"))
                    Amount2 = IIf(IsDBNull(rsTemp.Item("Amount2")), 0, rsTemp.Item("Amount2"))
                    Rate2 = IIf(IsDBNull(rsTemp.Item("Rate2")), 0, rsTemp.Item("Rate2"))
                    RecDate = GetDateForDB(rsTemp.Item("RecDate"))
                    FinalAmount1 = IIf(IsDBNull(rsTemp.Item("FinalAmount1")), 0, rsTemp.Item("FinalAmount1"))
                    FinalRate1 = IIf(IsDBNull(rsTemp.Item("FinalRate1")), 0, rsTemp.Item("FinalRate1"))
                    FinalAmount2 = IIf(IsDBNull(rsTemp.Item("FinalAmount2")), 0, rsTemp.Item("FinalAmount2"))
                    FinalRate2 = IIf(IsDBNull(rsTemp.Item("FinalRate2")), 0, rsTemp.Item("FinalRate2"))
                    FormNo = IIf(IsDBNull(rsTemp.Item("FormNo")), "", rsTemp.Item("FormNo"))
                    Remarks = IIf(IsDBNull(rsTemp.Item("Remarks")), "", rsTemp.Item("Remarks"))
                    Status = IIf(IsDBNull(rsTemp.Item("Status")), 0, rsTemp.Item("Status"))
                    ' The property OperatorId maps to the column named "Operator", not to a column
                    ' of the same name.
                    OperatorId = IIf(IsDBNull(rsTemp.Item("Operator")), 0, rsTemp.Item("Operator"))
                    Supervisor = IIf(IsDBNull(rsTemp.Item("Supervisor")), 0, rsTemp.Item("Supervisor"))
                    BidEntryDate = GetDateForDB(rsTemp.Item("BidEntryDate"))
                End With
            End With

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties on row 0 of rsMain, which must already exist and have
    ''' these columns or the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataRow

        Try
            rsTemp = rsMain.Rows(0)
            With rsTemp
                With rsMain
                    ' A zero or empty value is stored as DBNull. For example, Amount1 = 0 is
                    ' written as NULL, and after FillProperties runs it reads back as 0, so zero
                    ' values round-trip but are saved as NULL.
                    rsTemp.Item("CapNoteAuto") = IIf(CapNoteAuto = 0, System.DBNull.Value, CapNoteAuto)
                    rsTemp.Item("BidderAcno") = IIf(BidderAcno = 0, System.DBNull.Value, BidderAcno)
                    rsTemp.Item("Amount1") = IIf(Amount1 = 0, System.DBNull.Value, Amount1)
                    rsTemp.Item("Rate1") = IIf(Rate1 = 0, System.DBNull.Value, Rate1)
                    rsTemp.Item("Amount2") = IIf(Amount2 = 0, System.DBNull.Value, Amount2)
                    rsTemp.Item("Rate2") = IIf(Rate2 = 0, System.DBNull.Value, Rate2)
                    rsTemp.Item("RecDate") = GetDateForDB(RecDate)
                    rsTemp.Item("FinalAmount1") = IIf(FinalAmount1 = 0, System.DBNull.Value, FinalAmount1)
                    rsTemp.Item("FinalRate1") = IIf(FinalRate1 = 0, System.DBNull.Value, FinalRate1)
                    rsTemp.Item("FinalAmount2") = IIf(FinalAmount2 = 0, System.DBNull.Value, FinalAmount2)
                    rsTemp.Item("FinalRate2") = IIf(FinalRate2 = 0, System.DBNull.Value, FinalRate2)
                    rsTemp.Item("FormNo") = IIf(FormNo = "", System.DBNull.Value, FormNo)
                    rsTemp.Item("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)
                    ' Unlike the other fields, Status is written as-is, so a zero status is saved
                    ' as 0 and never as DBNull.
                    rsTemp.Item("Status") = IIf(Status = 0, 0, Status)
                    rsTemp.Item("Operator") = IIf(OperatorId = 0, System.DBNull.Value, OperatorId)
                    rsTemp.Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                    rsTemp.Item("BidEntryDate") = GetDateForDB(BidEntryDate)
                End With
            End With

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' UpdateMode is declared ByRef but is only read and is never assigned here. Any mode other
    ''' than InsertUpdate edits the row already in rsMain, so an update needs an earlier successful
    ''' GetRecord. The result is whatever the data layer's InsertUpdateRecord reports.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim myData As dCapitalNoteBidRec
        Dim rsTemp As DataRow
        Dim miUpdateMode As DataUpdateEnum
        Dim miRecStatus As Boolean


        Try
            myData = New dCapitalNoteBidRec
            miUpdateMode = UpdateMode
            ' If no table has been loaded yet, there is no row to update, so the call is forced
            ' into insert mode whatever the caller passed.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                miUpdateMode = DataUpdateEnum.InsertUpdate
            End If

            If (miUpdateMode = DataUpdateEnum.InsertUpdate) Then
                ' Replaces rsMain with the data layer's result for id 0, which supplies the
                ' table's columns before a new row is added. If that call returned rows,
                ' FillProperties would run and overwrite the properties set by the caller before
                ' FillRs copies them.
                GetRecord(0)
            End If

            ' In insert mode the new row becomes Rows(0) only when the table from GetRecord(0) is
            ' empty, because FillRs and FillProperties both work on Rows(0).
            If miUpdateMode = DataUpdateEnum.InsertUpdate Then
                rsTemp = rsMain.NewRow
                rsMain.Rows.Add(rsTemp)
            Else
                rsTemp = rsMain.Rows(0)
            End If

            Call FillRs()

            ' Passes the whole table rather than the single row, so the data layer decides from
            ' the row state whether to insert or update.
            miRecStatus = myData.InsertUpdateRecord(rsMain)
            ' Copies row 0 back into the properties after the save, so they reflect any values the
            ' data layer changed in that row.
            Call FillProperties()
            myData = Nothing

            InsertUpdateRecord = miRecStatus

        Catch exc As Exception
            Throw LANVOVEXError(exc, _
            "InsertUpdateRecord", _
            gModuleName)
        End Try
    End Function


    ' Returns Record(s) based on the PAutoId
    Public Function GetRecord(ByRef PAutoId As Integer) As Boolean

        Dim myData As dCapitalNoteBidRec

        Try
            myData = New dCapitalNoteBidRec
            ' rsMain is replaced even when no row matches. If the data layer returned Nothing, the
            ' Rows access below would throw and the error would be rethrown through LANVOVEXError.
            rsMain = myData.GetRecord(PAutoId, Nothing)

            ' When no rows come back, the function falls out of the Try and returns the Boolean
            ' default False, and the properties keep their previous values.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                myData = Nothing
                Return True
            End If

        Catch exc As Exception
            Throw LANVOVEXError(exc, _
            "GetRecord", _
            gModuleName)
        End Try
    End Function

    Public Function GetCapitalNoteBids(ByVal CapitalNoteCode As Integer) As DataTable
        GetCapitalNoteBids = Nothing
        Try
            Dim myData As New dCapitalNoteBidRec
            ' Returns the data layer's table directly. The initial Nothing is returned only if
            ' that call itself returns Nothing, because any exception is rethrown rather than
            ' swallowed.
            GetCapitalNoteBids = myData.GetCapitalNoteBids(CapitalNoteCode)
            myData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalNoteBids", gModuleName)
        End Try
   End Function

    Public Function GetAllCapitalNoteBids(ByVal CapitalNoteCode As Integer) As DataTable
        GetAllCapitalNoteBids = Nothing
        Try
            Dim myData As New dCapitalNoteBidRec
            ' Works the same way as GetCapitalNoteBids but calls the data layer's
            ' GetAllCapitalNoteBids method for the same CapitalNoteCode.
            GetAllCapitalNoteBids = myData.GetAllCapitalNoteBids(CapitalNoteCode)
            myData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllCapitalNoteBids", gModuleName)
        End Try
    End Function
    Public Function IsFormNoDuplicate(ByVal FormNo As String, ByVal OldFormNo As String) As Boolean
        IsFormNoDuplicate = False
        Try
            Dim myData As New dCapitalNoteBidRec
            ' Inside this function, FormNo refers to the parameter, not to the class property it
            ' shadows. Both the new and the old form number go to the data layer, which decides
            ' what counts as a duplicate.
            IsFormNoDuplicate = myData.IsFormNoDuplicate(FormNo, OldFormNo)
            myData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFormNoDuplicate", gModuleName)
        End Try
        Return IsFormNoDuplicate
    End Function
End Class
