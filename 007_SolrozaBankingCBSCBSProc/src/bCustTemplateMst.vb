' Wraps one customer template master record for the dCustTemplateMst data layer. GetRecord loads
' the record into the shared rsMain table and copies its first row into the TemplateID and
' TemplateName properties. InsertUpdateRecord writes the properties back into that row and passes
' the table to the data layer for saving. Row 0 of rsMain must exist before FillRs runs, so a
' record is loaded, or the insert path is taken, before saving. Each failure is rethrown through
' LANVOVEXError, tagged with the method name and gModuleName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bCustTemplateMst

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustTemplateMst"

    Private mvarTemplateID As Integer
    Private mvarTemplateName As String
    ''' <summary>
    ''' Holds the table from the last load; property copies in either direction use only row 0.
    ''' </summary>
    Private rsMain As DataTable

    Public Property TemplateID() As Integer
        Get
            TemplateID = mvarTemplateID
        End Get
        Set(ByVal Value As Integer)
            mvarTemplateID = Value
        End Set
    End Property

    Public Property TemplateName() As String
        Get
            TemplateName = mvarTemplateName
        End Get
        Set(ByVal Value As String)
            mvarTemplateName = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                ' DBNull columns become 0 and the empty string. An empty table makes Rows(0)
                ' throw, which is wrapped and rethrown.
                TemplateID = IIf(IsDBNull(.Rows(0).Item("TemplateID")), 0, .Rows(0).Item("TemplateID"))
                TemplateName = IIf(IsDBNull(.Rows(0).Item("TemplateName")), "", .Rows(0).Item("TemplateName"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Only TemplateName is written back, with an empty name stored as DBNull.
                ' FillProperties reads that DBNull back as the empty string.
                .Rows(0).Item("TemplateName") = IIf(TemplateName = "", System.DBNull.Value, TemplateName)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetList() As DataTable
        Dim dao As dCustTemplateMst
        Dim dt1 As New DataTable
        Try
            dao = New dCustTemplateMst
            dt1 = dao.GetList()
            Return dt1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt1 = Nothing
            dao = Nothing
        End Try
    End Function


    Public Function GetRecord(ByVal Code As Int16, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dao As dCustTemplateMst
        Try
            dao = New dCustTemplateMst
            dao = New dCustTemplateMst
            rsMain = dao.GetRecord(Code, Nothing)

            ' Returns True only when a row came back. On False the properties keep their earlier
            ' values.
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

            dao = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim dao As New dCustTemplateMst
        Try
            dao = New dCustTemplateMst

            If UpdateMode = EnumClass.DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then

                rsMain = New DataTable()
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' On insert, rsMain is reloaded with code 0, then a blank row is appended to it.
                Call GetRecord(0, Nothing)
                Dim drNew As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(drNew)
            End If

            FillRs()

            InsertUpdateRecord = dao.InsertUpdateRecord(rsMain)

            ' Re-reads row 0 into the properties after the save.
            FillProperties() 'for activating iuInsert & iuUpdate mode!
            dao = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
