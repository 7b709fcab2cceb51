' Holds one monitoring research code, with its Code, AlphaCode and Description. One
' dMonitoringResearchcodeMst is created with the object and reused by every call. GetRecord loads
' rsMain and copies row 0 into the properties. InsertUpdateRecord writes the properties back into
' row 0 and saves the table, so an update expects an earlier successful GetRecord. A missing row
' is reported through ErrorStr and a False result, not through an exception.
Imports Solroza.Banking.CBS.CBSData

Public Class bMonitoringResearchcodeMst
    Inherits BusinessCommon

    Dim rsMain As DataTable

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMonitoringResearchcodeMst"

    ''' <summary>
    ''' Set only by GetRecord when no row is found and never cleared, so it keeps the last such
    ''' message.
    ''' </summary>
    Public ErrorStr As String

#Region "Class Variables"

    'monitoring resarchcode tables 
    Private WithEvents objData As New dMonitoringResearchcodeMst

    ''Monitoring Research code  
    Private mvarCode As Integer
    Private mvarAlphaCode As String
    Private mvarDescription As String

#End Region

#Region "Properties - Monitoring Research Codes"

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)
            mvarAlphaCode = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' DBNull is read as 0 for Code and as "" for the text columns. An empty table makes Rows(0)
    ''' throw, and the error is rethrown wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                AlphaCode = IIf(IsDBNull(.Rows(0).Item("AlphaCode")), "", .Rows(0).Item("AlphaCode"))
                Description = IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description"))
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Only AlphaCode and Description are written back, with "" stored as DBNull; Code keeps
    ''' whatever value the row already has.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("AlphaCode") = IIf(AlphaCode = "", System.DBNull.Value, AlphaCode)
                .Rows(0).Item("Description") = IIf(Description = "", System.DBNull.Value, Description)
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetList() As DataTable

        Dim rs As DataTable = Nothing

        Try
            rs = objData.GetList

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName)

        End Try

        Return rs

    End Function

    'DETAILS

    Public Function GetRecord(ByVal pCode As Integer, _
                                ByVal pAlphacode As String, Optional ByVal dt As DataTable = Nothing) As Boolean

        Try

            rsMain = objData.GetRecord(pCode, pAlphacode)

            ' A Nothing table and an empty one both count as not found. ErrorStr gets the Trn0551
            ' business message, and False is returned with the properties unchanged.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            Else
                FillProperties()
                Return True

            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function



    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Dim dr As DataRow
        Dim blnreturnvalue As Boolean

        Try
            ' On insert an empty DataTable is created if none exists, but GetRecord(0, 0) below
            ' replaces rsMain with whatever the data layer returns.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then

                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                'NEED A NEW RECORD SET

                GetRecord(0, 0)
                ' The blank row is appended to the table fetched for code 0. When that lookup
                ' finds no row, GetRecord also sets ErrorStr, so ErrorStr can hold the not-found
                ' message after an insert.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            'STORE DATA FIELDS
            FillRs()
            'UPDATE DB

            blnreturnvalue = objData.InsertUpdateRecord(rsMain)

            ' Unlike bMobileLog, the properties are re-read from row 0 whether or not the save
            ' succeeded.
            FillProperties()
            Return blnreturnvalue
        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
