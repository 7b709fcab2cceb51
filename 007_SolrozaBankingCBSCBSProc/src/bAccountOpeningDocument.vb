' Keeps one account-opening document record (its file name, description, type and binary content)
' in private fields and moves it to and from a single-row DataTable supplied by
' CBSData.dAccountOpeningDocument. GetRecordByAuto loads a row into rsMain and copies it into the
' fields through FillProperties. InsertUpdateRecord writes the fields back into rsMain through
' FillRS, passes the table to the data layer, then re-reads the row. GetListByRefAuto and
' RemoveDocument hand straight through to the data layer. Every method rethrows failures through
' LANVOVEXError, tagged with its own name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bAccountOpeningDocument
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name, so a rethrown error names this class
    ''' as well as the method that failed.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountOpeningDocument"

    Private mvarAuto As Integer
    Private mvarRefAuto As Integer
    Private mvarFileName As String
    Private mvarDescription As String
    Private mvarDocumentType As String
    Private mvarDocument As Object

    ''' <summary>
    ''' Working table that FillProperties and FillRS read and write; only row 0 is ever used.
    ''' GetRecordByAuto replaces it, and InsertUpdateRecord reuses it in update mode, so an update
    ''' needs a row loaded by an earlier successful GetRecordByAuto.
    ''' </summary>
    Private rsMain As DataTable
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property RefAuto() As Integer
        Get
            RefAuto = mvarRefAuto
        End Get
        Set(ByVal Value As Integer)
            mvarRefAuto = Value
        End Set
    End Property
    Public Property FileName() As String
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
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
    Public Property DocumentType() As String
        Get
            DocumentType = mvarDocumentType
        End Get
        Set(ByVal Value As String)
            mvarDocumentType = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as Object, but FillRS casts it to Byte(), so before a save it must be Nothing or a byte
    ''' array or the cast throws.
    ''' </summary>
    Public Property Document() As Object
        Get
            Document = mvarDocument
        End Get
        Set(ByVal Value As Object)
            mvarDocument = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 into the fields and turns database nulls into "" for text and Nothing for
    ''' Document, so callers never see DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain.Rows(0)
                ' Auto and RefAuto have no null check, so a null in either column makes the
                ' conversion fail, and the error is rethrown.
                mvarAuto = .Item("Auto")
                mvarRefAuto = .Item("RefAuto")
                mvarFileName = IIf(IsDBNull(.Item("FileName")), "", .Item("FileName"))
                mvarDescription = IIf(IsDBNull(.Item("Description")), "", .Item("Description"))
                mvarDocumentType = IIf(IsDBNull(.Item("DocumentType")), "", .Item("DocumentType"))
                If IsDBNull(.Item("Document")) Then
                    mvarDocument = Nothing
                Else
                    mvarDocument = CType(.Item("Document"), Byte())
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Does the reverse of FillProperties: "" becomes DBNull, so an empty description and a missing
    ''' one look the same after a save and reload.
    ''' </summary>
    Private Sub FillRS()
        Try
            With rsMain.Rows(0)
                .Item("Auto") = mvarAuto
                .Item("RefAuto") = mvarRefAuto
                .Item("FileName") = IIf(mvarFileName = "", DBNull.Value, mvarFileName)
                .Item("Description") = IIf(mvarDescription = "", DBNull.Value, mvarDescription)
                .Item("DocumentType") = IIf(mvarDocumentType = "", DBNull.Value, mvarDocumentType)
                If IsNothing(mvarDocument) Then
                    .Item("Document") = DBNull.Value
                Else
                    .Item("Document") = CType(mvarDocument, Byte())
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False and leaves the fields unchanged when no row matches, but rsMain is still
    ''' replaced by the empty result.
    ''' </summary>
    Public Function GetRecordByAuto(pAutoNo As Integer) As Boolean
        GetRecordByAuto = False
        Dim dData As CBSData.dAccountOpeningDocument
        Try
            dData = New CBSData.dAccountOpeningDocument
            rsMain = dData.GetRecordByAuto(pAutoNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' In insert mode, or when nothing has been loaded yet, builds a fresh row; otherwise
    ''' overwrites the row last loaded. UpdateMode is passed ByRef but is never assigned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dData As CBSData.dAccountOpeningDocument
        Dim mResult As Boolean
        Try
            dData = New CBSData.dAccountOpeningDocument
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Reloads rsMain from the data layer for key -1 to get the table's columns, then
                ' adds a blank row for FillRS to fill; the New DataTable just before is replaced
                ' by this call.
                Me.GetRecordByAuto(-1)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRS()
            mResult = dData.InsertUpdateRecord(rsMain)
            ' Re-reads the row after the save, so the fields match whatever the row holds once the
            ' data layer has processed it.
            FillProperties()
            InsertUpdateRecord = mResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function
    Public Function GetListByRefAuto(ByVal pRefAuto As Integer) As DataTable
        Try
            Dim dData As New CBSData.dAccountOpeningDocument
            GetListByRefAuto = dData.GetListByRefAuto(pRefAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByRefAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's result unchanged; this object's fields and rsMain are not touched.
    ''' </summary>
    Public Function RemoveDocument(ByVal pAutoNo As Integer) As Boolean
        Try
            Dim dData As New CBSData.dAccountOpeningDocument
            RemoveDocument = dData.RemoveDocument(pAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveDocument", gModuleName)
        End Try
    End Function
End Class
