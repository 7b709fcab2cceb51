' Holds one image record as properties and moves it between those fields and a DataTable supplied
' by the dCTSImages data object. GetRecordByAuto loads the table for a given Auto and copies its
' first row into the fields through FillProperties. InsertUpdateRecord copies the fields into that
' row through FillRs, hands the table to the data layer to save, then reads the row back into the
' fields. The table in rsMain is the state the two paths share, so an update relies on an earlier
' load. Any failure is rethrown through LANVOVEXError, tagged with the method name and
' gModuleName.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bCTSImages
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCTSImages"
    Public ErrorStr As String

    Private mvarAuto As Integer
    Private mvarBatchId As Integer
    Private mvarFileID As Integer
    Private mvarItemSeqNum As Long
    Private mvarViewFormat As String
    Private mvarCompressionType As String
    Private mvarViewSideIndicator As String
    Private mvarImageDataLength As Long
    Private mvarImageDataOffset As Long
    Private mvarImageFileName As String
    Private mvarCTSTrnAuto As Integer

    ''' <summary>
    ''' Table whose first row mirrors the property fields. It stays Nothing until GetRecordByAuto or
    ''' InsertUpdateRecord assigns it.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal value As Integer)
            mvarBatchId = value
        End Set
    End Property

    Public Property FileID() As Integer
        Get
            FileID = mvarFileID
        End Get
        Set(ByVal value As Integer)
            mvarFileID = value
        End Set
    End Property

    Public Property ItemSeqNum() As Long
        Get
            ItemSeqNum = mvarItemSeqNum
        End Get
        Set(ByVal value As Long)
            mvarItemSeqNum = value
        End Set
    End Property

    Public Property ViewFormat() As String
        Get
            ViewFormat = mvarViewFormat
        End Get
        Set(ByVal value As String)
            mvarViewFormat = value
        End Set
    End Property

    Public Property CompressionType() As String
        Get
            CompressionType = mvarCompressionType
        End Get
        Set(ByVal value As String)
            mvarCompressionType = value
        End Set
    End Property

    Public Property ViewSideIndicator() As String
        Get
            ViewSideIndicator = mvarViewSideIndicator
        End Get
        Set(ByVal value As String)
            mvarViewSideIndicator = value
        End Set
    End Property

    Public Property ImageDataLength() As Long
        Get
            ImageDataLength = mvarImageDataLength
        End Get
        Set(ByVal value As Long)
            mvarImageDataLength = value
        End Set
    End Property

    Public Property ImageDataOffset() As Long
        Get
            ImageDataOffset = mvarImageDataOffset
        End Get
        Set(ByVal value As Long)
            mvarImageDataOffset = value
        End Set
    End Property

    Public Property ImageFileName() As String
        Get
            ImageFileName = mvarImageFileName
        End Get
        Set(ByVal value As String)
            mvarImageFileName = value
        End Set
    End Property

    Public Property CTSTrnAuto() As Integer
        Get
            CTSTrnAuto = mvarCTSTrnAuto
        End Get
        Set(ByVal value As Integer)
            mvarCTSTrnAuto = value
        End Set
    End Property

    Private Sub FillProperties()
        Try

            With rsMain
                ' Only row 0 is read, so the table must hold at least one row or Rows(0) throws. A
                ' DBNull number becomes 0 and a DBNull string becomes "", so a null column and a
                ' stored zero or empty value look the same to callers.
                mvarAuto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                mvarBatchId = IIf(IsDBNull(.Rows(0)("BatchId")), 0, .Rows(0)("BatchId"))
                mvarFileID = IIf(IsDBNull(.Rows(0)("FileID")), 0, .Rows(0)("FileID"))
                mvarItemSeqNum = IIf(IsDBNull(.Rows(0)("ItemSeqNum")), 0, .Rows(0)("ItemSeqNum"))
                mvarViewFormat = IIf(IsDBNull(.Rows(0)("ViewFormat")), "", .Rows(0)("ViewFormat"))
                mvarCompressionType = IIf(IsDBNull(.Rows(0)("CompressionType")), "", .Rows(0)("CompressionType"))
                mvarViewSideIndicator = IIf(IsDBNull(.Rows(0)("ViewSideIndicator")), "", .Rows(0)("ViewSideIndicator"))
                mvarImageDataLength = IIf(IsDBNull(.Rows(0)("ImageDataLength")), 0, .Rows(0)("ImageDataLength"))
                mvarImageDataOffset = IIf(IsDBNull(.Rows(0)("ImageDataOffset")), 0, .Rows(0)("ImageDataOffset"))
                mvarImageFileName = IIf(IsDBNull(.Rows(0)("ImageFileName")), "", .Rows(0)("ImageFileName"))
                mvarCTSTrnAuto = IIf(IsDBNull(.Rows(0)("CTSTrnAuto")), 0, .Rows(0)("CTSTrnAuto"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try

            With rsMain
                ' This is the reverse of FillProperties: 0 or "" is written as DBNull. For
                ' example, an ImageDataOffset of 0 is stored as null and reads back as 0.
                .Rows(0)("Auto") = IIf(mvarAuto = 0, DBNull.Value, mvarAuto)
                .Rows(0)("BatchId") = IIf(mvarBatchId = 0, DBNull.Value, mvarBatchId)
                .Rows(0)("FileID") = IIf(mvarFileID = 0, DBNull.Value, mvarFileID)
                .Rows(0)("ItemSeqNum") = IIf(mvarItemSeqNum = 0, DBNull.Value, mvarItemSeqNum)
                .Rows(0)("ViewFormat") = IIf(mvarViewFormat = "", DBNull.Value, mvarViewFormat)
                .Rows(0)("CompressionType") = IIf(mvarCompressionType = "", DBNull.Value, mvarCompressionType)
                .Rows(0)("ViewSideIndicator") = IIf(mvarViewSideIndicator = "", DBNull.Value, mvarViewSideIndicator)
                .Rows(0)("ImageDataLength") = IIf(mvarImageDataLength = 0, DBNull.Value, mvarImageDataLength)
                .Rows(0)("ImageDataOffset") = IIf(mvarImageDataOffset = 0, DBNull.Value, mvarImageDataOffset)
                .Rows(0)("ImageFileName") = IIf(mvarImageFileName = "", DBNull.Value, mvarImageFileName)
                .Rows(0)("CTSTrnAuto") = IIf(mvarCTSTrnAuto = 0, DBNull.Value, mvarCTSTrnAuto)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the data layer returns no rows. In that case rsMain still becomes the
    ''' empty table, but the fields keep whatever values they held before.
    ''' </summary>
    Public Function GetRecordByAuto(pAutoNo As Integer) As Boolean
        Dim vRet As Boolean = False
        Dim vData As dCTSImages

        Try
            vData = New dCTSImages

            rsMain = vData.GetRecordByAuto(pAutoNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                vRet = True
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            vData = Nothing
        End Try

        Return vRet

    End Function

    ''' <summary>
    ''' In Update mode with a table already loaded, the save goes back through the row
    ''' GetRecordByAuto filled. Load the record first, then change the properties, then call this.
    ''' UpdateMode is only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim vRet As Boolean
        Dim vData As dCTSImages
        Try
            vData = New dCTSImages

            ' A fresh row is built when nothing has been loaded yet or an insert is asked for.
            ' GetRecordByAuto(-1) replaces the new DataTable with the one the data layer returns,
            ' which supplies the columns. If that call returned a row, FillProperties would
            ' overwrite the current fields before FillRs runs.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecordByAuto(-1)

                ' FillRs writes only to Rows(0). The added row is the one that gets filled when
                ' the table from the -1 lookup is empty.
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()

            ' The Boolean from the data layer is passed straight back as this method's result.
            vRet = vData.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the save, so the fields match what the data layer left in the
            ' table, with nulls turned back into 0 or "".
            FillProperties()

            Return vRet

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            vData = Nothing
        End Try
    End Function

End Class
