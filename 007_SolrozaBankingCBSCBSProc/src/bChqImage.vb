' Loads one cheque-image row through dChqImage into properties and sends properties back through
' the same data class. GetRecord fills rsMain and, when a row comes back, FillProperties copies
' its first row into the fields, decoding the FrontSide and BackSide byte columns into Image
' objects. InsertUpdateRecord reuses or reloads rsMain, adds a blank row for inserts, copies the
' properties into the first row with FillRs, saves the table, and on success reads the row back.
' Each method wraps a failure through LANVOVEXError with its own name and gModuleName, then
' rethrows it.
Imports System.Data
Imports System.Drawing
Imports System.IO
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bChqImage
    Inherits BusinessCommon
    Const gModuleName = "Solroza.Banking.CBS.CBSProc.bChqImage"
    Private mvarAuto As Integer
    ''' <summary>
    ''' Object rather than Date so it can carry DBNull.Value when the row has no TrnDate; FillRs
    ''' writes it back to the row unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarFrontSide As Image
    Private mvarBackSide As Image
    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; all of them touch only
    ''' Rows(0), so the table must hold a row before FillProperties or FillRs runs.
    ''' </summary>
    Private rsMain As DataTable
    Private Const conChunkSize As Short = 5000

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property FrontSide() As Image
        Get
            Return mvarFrontSide
        End Get
        Set(ByVal value As Image)
            mvarFrontSide = value
        End Set
    End Property

    Public Property BackSide() As Image
        Get
            Return mvarBackSide
        End Get
        Set(ByVal value As Image)
            mvarBackSide = value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                ' Null columns become 0; a non-null value is converted late-bound to Integer, e.g.
                ' a stored 42 gives AutoID 42.
                Me.AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                ' Keeps DBNull.Value instead of a default date, so a missing date survives a
                ' load-and-save round trip.
                Me.TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                ' Passed ByRef so the decoded image lands straight in the backing field; 1 selects
                ' the FrontSide column and 2 the BackSide column.
                FillImageFromRS(mvarFrontSide, 1)
                FillImageFromRS(mvarBackSide, 2)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Zero is written as DBNull, the reverse of FillProperties, so AutoID 0 goes into
                ' the row as null and reads back as 0.
                .Rows(0).Item("Auto") = IIf(Me.AutoID = 0, DBNull.Value, Me.AutoID)
                .Rows(0).Item("TrnDate") = Me.TrnDate
                .Rows(0).Item("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
                FillRsWithImages(mvarFrontSide, 1)
                FillRsWithImages(mvarBackSide, 2)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer) As Boolean
        Dim DB As New dChqImage
        Try
            rsMain = DB.GetRecord(pAuto, pTrnDate, pBranchCode, "", Nothing)
            ' With no rows the properties keep their previous values and the function returns its
            ' default False.
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            DB = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim DB As New dChqImage
        Try
            ' An insert always reloads, and so does a save with no earlier GetRecord. The
            ' GetRecord call with Auto 0 and the current date and branch replaces the new
            ' DataTable with one from the data layer. In update mode a table loaded earlier is
            ' reused, so its first row is edited in place.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0, mvarTrnDate, mvarBranchCode)
            End If

            'add a record when need to insert
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim drMain As DataRow
                drMain = rsMain.NewRow
                ' The blank row gives FillRs a row 0 to write into when the reload returned no
                ' rows.
                rsMain.Rows.Add(drMain)
            End If

            Call FillRs()
            InsertUpdateRecord = DB.InsertUpdateRecord(rsMain)
            ' On success the properties are re-read from the saved row, including both images, so
            ' they match the table handed to the data layer.
            If InsertUpdateRecord Then Call FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            DB = Nothing
        End Try
    End Function

    Private Sub FillRsWithImages(ByRef myImage As Image, ByVal ImageType As Short)
    End Sub

    Private Sub FillImageFromRS(ByRef myImage As Image, ByVal ImageType As Short)
        Try
            ' Any ImageType other than 1 or 2 leaves myImage untouched.
            If ImageType = 1 Then
                If IsDBNull(rsMain.Rows(0).Item("FrontSide")) Then
                    ' A null column clears the image instead of keeping the previous one.
                    myImage = Nothing
                    Exit Sub
                End If
                ' The column must hold a Byte array; anything else fails the cast and is rethrown
                ' through LANVOVEXError.
                Dim MainImage As Byte() = CType(rsMain.Rows(0).Item("FrontSide"), Byte())
                ' The stream stays open because Image.FromStream needs its stream for as long as
                ' the image is used.
                Dim ms As New MemoryStream(MainImage)
                myImage = Image.FromStream(ms)
            ElseIf ImageType = 2 Then
                If IsDBNull(rsMain.Rows(0).Item("BackSide")) Then
                    myImage = Nothing
                    Exit Sub
                End If
                Dim MainImage As Byte() = CType(rsMain.Rows(0).Item("BackSide"), Byte())
                Dim ms As New MemoryStream(MainImage)
                myImage = Image.FromStream(ms)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillImageFromRS", gModuleName)
        End Try
    End Sub

End Class
