''' <summary>
''' Keeps one login-history row in memory, exposing its columns as properties and copying them to
''' and from rsMain with FillProperties and FillRs. The GetRecord overloads load a row either by
''' record number or by terminal and user. InsertUpdateRecord writes the properties back through the
''' same objDB data object that the constructor creates. UpdateLoginLog bypasses the properties and
''' calls the data layer directly by terminal and user.
''' </summary>
Public Class bLoginHistory

    Inherits BusinessCommon


    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLogInHistory"

#Region " Property Local Variables "

    Private mvarAuto As Double
    Private mvarUserId As Integer
    Private mvarTerminalNo As Integer
    ''' <summary>
    ''' Typed Object rather than Date so the field can hold DBNull for a missing time, which is how
    ''' FillProperties leaves it.
    ''' </summary>
    Private mvarStartTime As Object
    Private mvarEndTime As Object
    Private mvarStatus As Short
    Private mvarAppServerName As String



#End Region

#Region " Properties "

    Public Property Auto_Renamed() As Double
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Double)
            mvarAuto = Value
        End Set
    End Property

    Public Property UserId() As Integer
        Get
            Return mvarUserId
        End Get
        Set(ByVal Value As Integer)
            mvarUserId = Value
        End Set
    End Property

    Public Property TerminalNo() As Integer
        Get
            Return mvarTerminalNo
        End Get
        Set(ByVal Value As Integer)
            mvarTerminalNo = Value
        End Set
    End Property

    Public Property StartTime() As Object
        Get
            Return mvarStartTime
        End Get
        Set(ByVal Value As Object)
            mvarStartTime = Value
        End Set
    End Property

    Public Property EndTime() As Object
        Get
            Return mvarEndTime
        End Get
        Set(ByVal Value As Object)
            mvarEndTime = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property AppServerName() As String
        Get
            Return mvarAppServerName
        End Get
        Set(ByVal Value As String)
            mvarAppServerName = Value
        End Set
    End Property
#End Region

#Region " DataBase Object "

    Private rsMain As DataTable
    Private objDB As CBSData.dLogInHistory
    ''' <summary>
    ''' Returns True when a row is found; with no row, the function result keeps its default of
    ''' False and the properties are unchanged.
    ''' </summary>
    Public Function GetRecord(ByRef RecordNumber As Integer) As Boolean

        Try
            rsMain = objDB.GetRecord(RecordNumber)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Looks up by terminal and user; only the first returned row fills the properties, and no
    ''' match gives False.
    ''' </summary>
    Public Function GetRecord(ByVal pTerminalNo As Integer, ByVal pUserID As Integer) As Boolean
        Try
            rsMain = objDB.GetRecord(pTerminalNo, pUserID)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Auto is read without a DBNull check, so the row must carry a value there. StartTime and
    ''' EndTime keep DBNull rather than a default, and a null AppServerName becomes an empty string.
    ''' </summary>
    Private Sub FillProperties()

        With rsMain
            Auto_Renamed = .Rows(0).Item("Auto")
            UserId = IIf(IsDBNull(.Rows(0).Item("UserID")), 0, .Rows(0).Item("UserID"))
            TerminalNo = IIf(IsDBNull(.Rows(0).Item("TerminalNo")), 0, .Rows(0).Item("TerminalNo"))
            StartTime = IIf(IsDBNull(.Rows(0).Item("StartTime")), DBNull.Value, .Rows(0).Item("StartTime"))
            EndTime = IIf(IsDBNull(.Rows(0).Item("EndTime")), DBNull.Value, .Rows(0).Item("EndTime"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            mvarAppServerName = IIf(IsDBNull(.Rows(0).Item("AppServerName")), "", .Rows(0).Item("AppServerName"))
        End With

    End Sub

    ''' <summary>
    ''' A zero UserID, TerminalNo or Status is written as DBNull. Times that are Nothing become
    ''' DBNull, while DBNull times pass through unchanged. AppServerName is written as is, so a null
    ''' loaded earlier goes back as an empty string.
    ''' </summary>
    Private Sub FillRs()

        With rsMain
            .Rows(0).Item("Auto") = Auto_Renamed
            .Rows(0).Item("UserID") = IIf(UserId = 0, DBNull.Value, UserId)
            .Rows(0).Item("TerminalNo") = IIf(TerminalNo = 0, DBNull.Value, TerminalNo)
            .Rows(0).Item("StartTime") = IIf(IsNothing(StartTime), DBNull.Value, (StartTime))
            .Rows(0).Item("EndTime") = IIf(IsNothing(EndTime), DBNull.Value, (EndTime))
            .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0).Item("AppServerName") = mvarAppServerName
        End With

    End Sub

#End Region


    ''' <summary>
    ''' Starts with an empty table that has no columns; InsertUpdateRecord uses those missing
    ''' columns to tell that nothing has been loaded yet.
    ''' </summary>
    Public Sub New()
        rsMain = New DataTable
        objDB = New CBSData.dLogInHistory
    End Sub

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim drTemp As DataRow
        Dim blnFound As Boolean

        Try
            ' No columns means no load has run, so the record for the current Auto_Renamed is
            ' fetched into rsMain before the row is filled.
            If rsMain.Columns.Count <= 0 Then
                rsMain = New DataTable
                GetRecord(Auto_Renamed)
            End If

            ' FillRs always writes Rows(0), so an insert first empties the table before adding
            ' this new one.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                drTemp = rsMain.NewRow()
                rsMain.Rows.Add(drTemp)
            End If

            FillRs()

            blnFound = objDB.InsertUpdateRecord(rsMain)

            Return blnFound

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Goes straight to the data layer with the terminal and user; rsMain and the properties are
    ''' left as they were.
    ''' </summary>
    Public Function UpdateLoginLog(ByVal pTerminalNo As Integer, ByVal pUserID As Integer) As Boolean
        Try
            Return objDB.UpdateLoginLog(pTerminalNo, pUserID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoginLog", g_modName)
        End Try
    End Function

End Class
