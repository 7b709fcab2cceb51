' Wraps one named running-number row (Name, Value, InitialiseWhen) that is loaded and saved
' through dRunningNumbers, and hands out the next number in a sequence. GetRecord fills the
' properties from the row, and InsertUpdateRecord writes them back and saves. NextNumber goes
' straight to the data layer and touches neither rsMain nor the properties.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bRunningNumbers
    Inherits BusinessCommon

    Private mvarName As String
    Private mvarValue As Double
    Private mvarInitialiseWhen As String

    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property Value() As Double
        Get
            Return mvarValue
        End Get
        Set(ByVal pValue As Double)
            mvarValue = pValue
        End Set
    End Property

    Public Property InitialiseWhen() As String
        Get
            Return mvarInitialiseWhen
        End Get
        Set(ByVal Value As String)
            mvarInitialiseWhen = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty table with no columns, which InsertUpdateRecord treats as not yet loaded.
    ''' </summary>
    Private rsMain As New DataTable
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bRunningNumbers"

    Private Sub FillProperties()
        With rsMain
            Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
            ' DBNull becomes 0 or an empty string, matching FillRs, which stores those values as
            ' DBNull. This method has no handler of its own, so an empty table raises from Rows(0)
            ' into the caller's Try.
            Value = IIf(IsDBNull(.Rows(0).Item("Value")), 0, .Rows(0).Item("Value"))
            InitialiseWhen = IIf(IsDBNull(.Rows(0).Item("InitialiseWhen")), "", .Rows(0).Item("InitialiseWhen"))
        End With
    End Sub

    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
            ' A Value of 0 is saved as DBNull and read back as 0.
            .Rows(0).Item("Value") = IIf(Value = 0, DBNull.Value, Value)
            .Rows(0).Item("InitialiseWhen") = IIf(InitialiseWhen = "", DBNull.Value, InitialiseWhen)
        End With
    End Sub

    Public Function GetRecord(ByVal strName As String) As Boolean
        Dim objData As New dRunningNumbers

        Try
            With objData
                ' The second argument is passed as Nothing. Zero rows leave the properties as they
                ' were and return the default False.
                rsMain = .GetRecord(strName, Nothing)
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                    Exit Function
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As New dRunningNumbers

        Try
            ''check if object is nothing or has no columns loaded
            If rsMain Is Nothing OrElse rsMain.Columns.Count = 0 Then
                ' Loaded directly, so the properties stay as the caller set them.
                rsMain = objData.GetRecord(Name)
            End If

            ' UpdateMode is compared with the literal 1 to append a blank row. FillRs writes
            ' Rows(0), so any loaded rows are cleared first and the appended row is filled.
            If UpdateMode = 1 Then rsMain.Rows.Clear() : rsMain.Rows.Add()
            FillRs()

            ' Returns the data layer's result; the properties are not reloaded after the save.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function NextNumber(ByRef ItemCode As RunningNumbersEnum) As Double
        Dim objData As New dRunningNumbers
        Try
            ' Delegates entirely to dRunningNumbers; bMarkAcCloseParameter uses it for its
            ' change-history batch ID. The result is a Double, which callers storing it into an
            ' Integer convert implicitly under Option Strict Off.
            NextNumber = objData.NextNumber(ItemCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NextNumber", g_modName)
        End Try
    End Function


End Class
