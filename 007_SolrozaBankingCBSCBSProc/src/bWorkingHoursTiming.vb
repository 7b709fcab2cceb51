' Entity for a working-hours timing record keyed by Code. The description is stored in the Name
' column, and the start and end times are kept as untyped Objects. GetRecord loads row 0 of a
' table from the single dWorkingHoursTiming instance into the properties. InsertUpdateRecord
' writes the properties back to row 0, saves, and reloads them on success; GetList returns the
' data layer's list table unchanged. An update uses the row loaded by the last GetRecord, so that
' call must come first on the same instance.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bWorkingHoursTiming

    Private rsMain As DataTable
    Public ErrorStr As String

    ''' <summary>
    ''' One data-layer object per instance, reached only through the read-only objData property.
    ''' </summary>
    Private __objData As New dWorkingHoursTiming

    Private mvarCode As Integer
    Private mvarDescription As String
    ''' <summary>
    ''' Held as Object so that a time value or Nothing passes between the row and the caller without
    ''' conversion.
    ''' </summary>
    Private mvarStartTime As Object
    Private mvarEndTime As Object

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bWorkingHoursTiming"

    Public Property Code() As Integer
        Get
            Return mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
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

    Private ReadOnly Property objData() As dWorkingHoursTiming
        Get
            Return __objData
        End Get
    End Property

    ''' <summary>
    ''' Fill entity class properties with table object values
    ''' </summary>
    Private Sub FillProperties()
        ' Only a Nothing table is skipped. An empty table throws at Rows(0), which sits outside
        ' the Try below and so is not wrapped.
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    Code = CInt(IIf(IsDBNull(.Item("Code")), 0, .Item("Code")))
                    Description = IIf(IsDBNull(.Item("Name")), "", .Item("Name"))
                    ' DBNull times become Nothing; FillRs writes StartTime and EndTime back as
                    ' they are, with no DBNull mapping.
                    StartTime = IIf(IsDBNull(.Item("starttime")), Nothing, .Item("starttime"))
                    EndTime = IIf(IsDBNull(.Item("endtime")), Nothing, .Item("endtime"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Updates the Table rows with entity class properties
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                ' A Code of 0 and an empty description are saved as DBNull.
                .Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Item("Name") = IIf(Description = "", DBNull.Value, Description)
                .Item("StartTime") = StartTime
                .Item("EndTime") = EndTime
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Load class properties with the specified Key
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try
            rsMain = objData.GetRecord(pCode)
            ' A missing table or zero rows sets ErrorStr and returns False without changing the
            ' properties.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Inserts or Updates the record depending on the mode
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Try
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain for key 0 so that the new row is built from the data layer's
                ' columns. If that key is missing, ErrorStr stays set to Record not found even
                ' when the insert then succeeds.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            ' On success the saved row is copied back, so the properties reflect the stored
            ' values; for example, a Code of 0 is saved as DBNull and comes back as 0.
            If InsertUpdateRecord Then
                FillProperties()

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList() As DataTable
        Dim rsTemp As DataTable = Nothing
        Try
            ' Exceptions are wrapped; otherwise the data layer's table is returned as is.
            rsTemp = objData.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return rsTemp
    End Function

End Class
