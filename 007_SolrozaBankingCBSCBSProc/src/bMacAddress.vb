' Loads and saves one registration record that pairs a MAC address with a client IP, computer name
' and registration time, through the dMacAddress data class. The two GetRecord overloads fetch a
' DataTable into rsMain, and FillProperties copies its first row into the private fields behind
' the properties. InsertUpdateRecord does the reverse: FillRs writes the fields into that row, the
' table goes to the data class, and the fields are refreshed from it. rsMain is the shared state,
' so an update needs a prior successful GetRecord to supply the row. Exceptions are wrapped by
' LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bMacAddress
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMacAddress"
    Public ErrorStr As String
    ''' <summary>
    ''' Holds the table from the last load; only its first row is ever read or written.
    ''' </summary>
    Private rsMain As DataTable

    'All property variable declarations
    Private mvarAutoNo As Integer
    Private mvarMacAddress As String
    Private mvarClientIP As String
    Private mvarComputerName As String
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value when the column is null.
    ''' </summary>
    Private mvarRegisterTime As Object

    'All property procedure declarations

    Public ReadOnly Property AutoNo() As Integer
        Get
            ' Set only from the "Auto" column in FillProperties; FillRs never writes it back.
            AutoNo = mvarAutoNo
        End Get
    End Property

    Public Property MacAddress() As String
        Get
            MacAddress = mvarMacAddress
        End Get
        Set(ByVal Value As String)
            mvarMacAddress = Value
        End Set
    End Property

    Public Property ClientIP() As String
        Get
            ClientIP = mvarClientIP
        End Get
        Set(ByVal Value As String)
            mvarClientIP = Value
        End Set
    End Property

    Public Property ComputerName() As String
        Get
            ComputerName = mvarComputerName
        End Get
        Set(ByVal Value As String)
            mvarComputerName = Value
        End Set
    End Property

    Public Property RegisterTime() As Object
        Get
            RegisterTime = mvarRegisterTime
        End Get
        Set(ByVal Value As Object)
            mvarRegisterTime = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            ' With no table or no rows, the fields keep their previous values.
            If IsNothing(rsMain) = True Then GoTo EventExitSub
            If rsMain.Rows.Count = 0 Then GoTo EventExitSub
            With rsMain.Rows(0)
                ' Null columns become 0, "" or DBNull.Value rather than raising a cast error.
                mvarAutoNo = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                mvarMacAddress = IIf(IsDBNull(.Item("MacAddress")), "", .Item("MacAddress"))
                mvarClientIP = IIf(IsDBNull(.Item("ClientIP")), "", .Item("ClientIP"))
                mvarComputerName = IIf(IsDBNull(.Item("ComputerName")), "", .Item("ComputerName"))
                mvarRegisterTime = IIf(IsDBNull(.Item("RegisterTime")), DBNull.Value, .Item("RegisterTime"))
            End With
EventExitSub:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            If IsNothing(rsMain) = True Then GoTo EventExitSub
            If rsMain.Rows.Count = 0 Then GoTo EventExitSub
            ' The "Auto" column is left untouched here, so the key comes only from the loaded row.
            With rsMain.Rows(0)
                .Item("MacAddress") = mvarMacAddress
                .Item("ClientIP") = mvarClientIP
                .Item("ComputerName") = mvarComputerName
                .Item("RegisterTime") = mvarRegisterTime
            End With
EventExitSub:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetRecord(ByVal intMacAuto As Integer) As Boolean
        Try
            ErrorStr = ""
            Dim mData As New dMacAddress
            rsMain = mData.GetRecord(intMacAuto)
            If rsMain.Rows.Count = 0 Then
                ' When nothing is found, the caller gets False with the Msg0032 text in ErrorStr,
                ' and the fields keep their old values.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0032")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim mData As dMacAddress
        ErrorStr = ""
        Try
            mData = New dMacAddress
            If IsNothing(rsMain) = True Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Insert replaces rsMain with the result for key 0 and appends a new row for
                ' FillRs to fill. The Boolean and ErrorStr set by GetRecord are not checked here.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' In update mode, a table created just above has no rows, so FillRs writes nothing.
            FillRs()
            InsertUpdateRecord = mData.InsertUpdateRecord(rsMain)
            ' Copies the row back so the properties, AutoNo included, match what the data class
            ' left in the table.
            FillProperties()
            mData = Nothing
            Return InsertUpdateRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the key lookup, but matches on the MAC address, client IP and computer name
    ''' together.
    ''' </summary>
    Public Function GetRecord(ByVal MacAdd As String, ByVal ClientIP As String, ByVal CompName As String) As Boolean
        Try
            ErrorStr = ""
            Dim mData As New dMacAddress
            rsMain = mData.GetRecord(MacAdd, ClientIP, CompName)
            If rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0032")
                Return False
            End If
            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

End Class
