' Business object for one stock range of numbered items (a series with starting and ending
' numbers) that mirrors one row of a data table through its properties. GetRecord and
' GetRecordBySeries_No load a row through dDDPOStock into rsMain and copy it into the properties
' via FillProperties. InsertUpdateRecord copies the properties back via FillRs and hands the table
' to the data layer. PassReject chains these steps: it loads a record, stamps the supervisor, date
' and authorisation flags, then saves in update mode. IsValid checks the properties and collects
' every failed rule into ErrorStr rather than stopping at the first.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bDDPOStock
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed with each method name to LANVOVEXError, so wrapped exceptions say where
    ''' they were raised.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDDPOStock"

    Private mvarAuto As Integer 'local copy
    Private mvarDDPOInd As Short 'local copy
    Private mvarSeries As String 'local copy
    Private mvarStartingNo As Integer 'local copy
    Private mvarEndingNo As Integer 'local copy
    Private mvarOperator As Integer 'local copy
    ''' <summary>
    ''' Dates are held as Object so they can carry DBNull.Value when the column is null; FillRs
    ''' writes EntryDate back exactly as held.
    ''' </summary>
    Private mvarEntryDate As Object 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthoDate As Object 'local copy
    Private mvarSeriesOver As Short 'local copy

    ''' <summary>
    ''' Collects validation messages from IsValid, each followed by a pipe; nothing here clears it,
    ''' so repeated IsValid calls append to the earlier text.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Holds the table last loaded from the data layer; FillProperties and FillRs both work only on
    ''' Rows(0), so it stands for the single record this object edits and saves.
    ''' </summary>
    Private rsMain As DataTable

    Public Sub New()
        rsMain = New DataTable
    End Sub

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property DDPOInd() As Short
        Get
            DDPOInd = mvarDDPOInd
        End Get
        Set(ByVal Value As Short)
            mvarDDPOInd = Value
        End Set
    End Property

    Public Property Series() As String
        Get
            ' Appending an empty string turns an unset Nothing into "", so IsValid and callers can
            ' compare against "" without a null check.
            Series = mvarSeries & ""
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property

    Public Property StartingNo() As Integer
        Get
            StartingNo = mvarStartingNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartingNo = Value
        End Set
    End Property

    Public Property EndingNo() As Integer
        Get
            EndingNo = mvarEndingNo
        End Get
        Set(ByVal Value As Integer)
            mvarEndingNo = Value
        End Set
    End Property


    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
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

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property

    Public Property SeriesOver() As Short
        Get
            SeriesOver = mvarSeriesOver
        End Get
        Set(ByVal Value As Short)
            mvarSeriesOver = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only the first row and needs at least one; both callers check Rows.Count first. Null
    ''' numeric columns become 0, a null Series becomes "" and null dates stay DBNull; with Option
    ''' Strict Off the Object returned by IIf is converted to each property's type on assignment.
    ''' </summary>
    Private Sub FillProperties()
        '*****************************************
        'This method will fill the local properties
        '*****************************************
        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                DDPOInd = IIf(IsDBNull(.Rows(0).Item("DDPOInd")), 0, .Rows(0).Item("DDPOInd"))
                Series = IIf(IsDBNull(.Rows(0).Item("Series")), "", .Rows(0).Item("Series"))
                StartingNo = IIf(IsDBNull(.Rows(0).Item("StartingNo")), 0, .Rows(0).Item("StartingNo"))
                EndingNo = IIf(IsDBNull(.Rows(0).Item("EndingNo")), 0, .Rows(0).Item("EndingNo"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), System.DBNull.Value, .Rows(0).Item("EntryDate"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                AuthoDate = IIf(IsDBNull(.Rows(0).Item("AuthoDate")), System.DBNull.Value, .Rows(0).Item("AuthoDate"))
                SeriesOver = IIf(IsDBNull(.Rows(0).Item("SeriesOver")), 0, .Rows(0).Item("SeriesOver"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every property except Auto into Rows(0), so a row must already exist. Operator and
    ''' Supervisor of 0 are stored as null, and AuthoDate is stored as null when it is DBNull or
    ''' DateTime.MinValue.
    ''' </summary>
    Private Sub FillRs()
        'This method fill the Rs(Dataset Row) with the Properties of the Class
        Try
            With rsMain
                .Rows(0).Item("DDPOInd") = DDPOInd
                .Rows(0).Item("Series") = IIf(Series = "", "", Series)
                .Rows(0).Item("StartingNo") = StartingNo
                .Rows(0).Item("EndingNo") = EndingNo
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
                .Rows(0).Item("EntryDate") = EntryDate
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Rows(0).Item("AuthoDate") = IIf(IsDBNull(AuthoDate) OrElse AuthoDate = System.DateTime.MinValue, System.DBNull.Value, AuthoDate)
                .Rows(0).Item("SeriesOver") = SeriesOver
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub


    ''' <summary>
    ''' Loads the record with the given Auto number into rsMain and the properties. When the data
    ''' layer returns no rows it returns False, leaves the properties untouched and still replaces
    ''' rsMain with the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        GetRecord = False
        Dim objData As New dDDPOStock
        Try
            objData = New dDDPOStock
            rsMain = objData.GetRecord(pAutoNo, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objData = Nothing

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", g_modName)
        End Try


    End Function




    ''' <summary>
    ''' On insert, or when no table is held, rsMain is reloaded through GetRecord(0) and a new row
    ''' is appended. On update the row loaded earlier by GetRecord is reused, so an update needs a
    ''' prior successful load for FillRs to have a row to write into.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objData As New dDDPOStock

            ' The working date is read before any branching so that an insert can stamp EntryDate
            ' with it; CDate converts the value FetchWorkingDate returns.
            Dim Copydt As DateTime = CDate(FetchWorkingDate(0))

            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, Nothing)
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                EntryDate = Copydt
                rsMain.Rows.Add(rsMain.NewRow())
            End If


            FillRs()

            ' The result is whatever the data layer reports for saving the table.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            objData = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    'For Authorisation
    Public Function GetListForAuthorisation(ByVal pDDPOInd As Short, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Dim objData As New dDDPOStock
            GetListForAuthorisation = objData.GetListForAuthorisation(pDDPOInd, pBranchCode, pSpr)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForAuthorisation", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns False without saving when no record has the given Auto number. Pass and reject both
    ''' set Authorised to 1 and stamp the supervisor and working date; only a reject also changes
    ''' Status.
    ''' </summary>
    Public Function PassReject(ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pPassRej As EnumClass.TransactionPassRejectEnum) As Boolean
        Try
            'First Get the Record
            If GetRecord(pAutoNo) Then
                'Now fill the particuar Property
                AuthoDate = FetchWorkingDate(0)
                'Whether Pass or Reject, Supervisor must be there
                Supervisor = pSpr
                Authorised = 1
                If pPassRej = EnumClass.TransactionPassRejectEnum.Reject Then
                    Status = 9        '9 is used for soft rejected transactions
                End If
                'Now Call the Update Method
                PassReject = Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs every check even after one fails, so ErrorStr lists all problems; the result is True
    ''' only when none failed.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objData As New dDDPOStock
        Try
            IsValid = True
            objData = New dDDPOStock
            'Series
            If Series = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0249") & "|"
                IsValid = False
            End If
            'Starting No
            If StartingNo = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0250") & "|"
                IsValid = False
            End If
            'Ending No
            If EndingNo = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0457") & "|"
                IsValid = False
            End If

            ' The range must start on a number ending in 1 and finish on one ending in 0, i.e.
            ' whole blocks of ten. For example, 101 to 200 passes (101 Mod 10 = 1, 200 Mod 10 =
            ' 0), while 100 to 200 fails here. A StartingNo of 0 also fails this check, adding a
            ' second message after the zero check above.
            If (StartingNo Mod 10) <> 1 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0458") & "|"
                IsValid = False
            End If
            If (EndingNo Mod 10) <> 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0459") & "|"
                IsValid = False
            End If

            ' Equal start and end numbers are not caught here, but the block rules above already
            ' force them apart, since one must end in 1 and the other in 0.
            If StartingNo > EndingNo Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0460") & "|"
                IsValid = False
            End If

            ' Asks the data layer whether this indicator, series and range count as a duplicate;
            ' this query runs even when earlier checks failed.
            If objData.isDuplicateEntry(DDPOInd, Series, StartingNo, EndingNo) = True Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0468") & "|"
                IsValid = False
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsValid", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Works like GetRecord but finds the record by indicator, series and starting number. It
    ''' returns False when no row matches, and rsMain then holds the empty result.
    ''' </summary>
    Public Function GetRecordBySeries_No(ByVal pDDPOInd As Short, ByVal pSeries As String, ByVal pStartNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As New dDDPOStock
        Try
            objData = New dDDPOStock
            rsMain = objData.GetRecordBySeries_No(pDDPOInd, pSeries, pStartNo, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordBySeries_No = True
                Exit Function
            End If
            objData = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordBySeries_No", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes straight through to the data layer and returns its table for the given indicator.
    ''' </summary>
    Public Function GetValidSeriesList(ByVal pDDPOInd As Short) As DataTable
        Dim objData As New dDDPOStock
        Dim dt As New DataTable
        Try
            objData = New dDDPOStock
            dt = objData.GetValidSeriesList(pDDPOInd)
            objData = Nothing
            Return dt
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetValidSeriesList", g_modName)
        End Try
    End Function

    'ChkFromHOStock:if true then check from DDInstruments where DDPOStock Auto, else check from Branch stock (BDDPOStock) with Branch Auto i.e. BranchId 
    Public Function CheckDDSTock(ByVal intDDPOInd As Short, ByVal blnChkFromHOStock As Boolean, ByVal lgBranchId As Integer, ByVal strAlpha As String, ByVal lgInstrumentNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As New dDDPOStock
        Try
            objData = New dDDPOStock
            CheckDDSTock = CBool(objData.CheckDDStock(intDDPOInd, (blnChkFromHOStock), lgBranchId, strAlpha, lgInstrumentNo))
        Catch exp As Exception
            Throw LANVOVEXError(exp, "CheckDDSTock", g_modName)
        End Try
    End Function
End Class
