' Loads, edits and saves one guarantee document row, keyed by account number, limit number and
' file number, through dGuaranteeDocument. GetRecord keeps the fetched DataTable in rsMain and
' copies its first row into the properties. Callers then change the properties and call
' InsertUpdateRecord, which copies them back into that first row with FillRs and hands the whole
' table to the data layer. The document bytes move between the Document property and the Document
' column through FillImageFromRS and FillRsWithImages. Any exception is rethrown through
' LANVOVEXError with the procedure and module names.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Holds one scanned document attached to a guarantee limit. The row last loaded stays in rsMain
''' and is the row written back on an update.
''' </summary>
Public Class bGuaranteeDocument
    Inherits BusinessCommon

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Private mvarAcNo As Double
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Private mvarFileNumber As Short
    Public Property FileNumber() As Short
        Get
            FileNumber = mvarFileNumber
        End Get
        Set(ByVal Value As Short)
            mvarFileNumber = Value
        End Set
    End Property
    Private mvarFileName As String
    Public Property FileName() As String
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the document bytes as Object. FillRsWithImages casts it to Byte(), so any value other
    ''' than Nothing or a byte array makes a save throw.
    ''' </summary>
    Private mvarDocument As Object
    Public Property Document() As Object
        Get
            Document = mvarDocument
        End Get
        Set(ByVal Value As Object)
            mvarDocument = Value
        End Set
    End Property
    Private mvarLimitNo As Integer
    Public Property LimitNo() As Integer
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal Value As Integer)
            mvarLimitNo = Value
        End Set
    End Property
    Private rsMain As DataTable

    Private Const conChunkSize As Short = 5000
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGuaranteeDocument"

    ''' <summary>
    ''' Needs rsMain to hold at least one row, and only GetRecord calls it, after checking the
    ''' count. Null columns become 0 or an empty string, so a stored null and a stored zero look the
    ''' same once loaded.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0)!BranchCode), 0, .Rows(0)!BranchCode)
                AcNo = IIf(IsDBNull(.Rows(0)!AcNo), 0, .Rows(0)!AcNo)
                FileNumber = IIf(IsDBNull(.Rows(0)!FileNumber), 0, .Rows(0)!FileNumber)
                FileName = IIf(IsDBNull(.Rows(0)!FileName), "", .Rows(0)!FileName)
                FillImageFromRS(mvarDocument)
                LimitNo = IIf(IsDBNull(.Rows(0)!LimitNo), 0, .Rows(0)!LimitNo)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes Rows(0) only. A BranchCode of 0 and an empty FileName go out as DBNull, while AcNo,
    ''' FileNumber and LimitNo are written even when zero, so a key left at 0 is stored as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)!BranchCode = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)!AcNo = AcNo
                .Rows(0)!FileNumber = FileNumber
                .Rows(0)!FileName = IIf(FileName = "", DBNull.Value, FileName)
                FillRsWithImages(mvarDocument)
                .Rows(0)!LimitNo = LimitNo
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' The parameters are ByRef but are only read here. On a miss it returns False and leaves the
    ''' properties as they were, while rsMain keeps the table that was returned, which may be empty
    ''' or Nothing.
    ''' </summary>
    Public Function GetRecord(ByRef pAcno As Double, ByRef pLimitNo As Integer,
                              ByRef pFileNo As Short) As Boolean
        Dim oBusiness As dGuaranteeDocument
        Const modProcedureName As String = "GetRecord"

        GetRecord = False
        Try
            oBusiness = New dGuaranteeDocument

            rsMain = oBusiness.GetRecord(pAcno, pLimitNo, pFileNo, Nothing)

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()

                    GetRecord = True
                End If
            End If

            oBusiness = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, modProcedureName, g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim oBusiness As dGuaranteeDocument
        Const modProcedureName As String = "InsertUpdateRecord"

        InsertUpdateRecord = False
        Try
            oBusiness = New dGuaranteeDocument

            ' With no row loaded, the record is fetched by the current AcNo, LimitNo and
            ' FileNumber into rsMain. The properties keep the values the caller set.
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                rsMain = oBusiness.GetRecord(AcNo, LimitNo, FileNumber, Nothing)
            End If

            ' FillRs writes only the first row. An insert clears the rows held, so the row added
            ' here is that first row.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()

            ' The result is whatever the data layer returns. rsMain stays loaded afterwards, so a
            ' later call with Update writes to the same row without fetching again.
            InsertUpdateRecord = oBusiness.InsertUpdateRecord(rsMain)
            oBusiness = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, modProcedureName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer. pLimitNo is 0 when left out, and neither rsMain
    ''' nor the properties are touched.
    ''' </summary>
    Public Function GetGntDocumentList(ByVal pAcno As Double, Optional ByVal pLimitNo As Integer = 0) As DataTable
        Dim oBusiness As dGuaranteeDocument
        Const modProcedureName As String = "GetGntDocumentList"

        Try
            oBusiness = New dGuaranteeDocument
            GetGntDocumentList = oBusiness.GetGntDocumentList(pAcno, pLimitNo)
            oBusiness = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, modProcedureName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' myImage is ByRef so that passing mvarDocument from FillProperties sets the field itself. A
    ''' null Document gives Nothing, and any other value must be a Byte() or the cast throws.
    ''' </summary>
    Private Sub FillImageFromRS(ByRef myImage As Object)
        Const modProcedureName As String = "FillImageFromRS"

        Try
            If IsDBNull(rsMain.Rows(0)!Document) Then
                myImage = Nothing
                Exit Sub
            End If
            myImage = CType(rsMain.Rows(0)!Document, Byte())
        Catch ex As Exception
            Throw LANVOVEXError(ex, modProcedureName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Works the other way from FillImageFromRS: Nothing becomes DBNull, so a record saved without
    ''' a document reads back with Document as Nothing.
    ''' </summary>
    Private Sub FillRsWithImages(ByRef myImage As Object)
        Const modProcedureName As String = "FillRsWithImages"

        Try
            If IsNothing(myImage) Then
                rsMain.Rows(0)!Document = DBNull.Value
                Exit Sub
            End If
            rsMain.Rows(0)!Document = CType(myImage, Byte())
        Catch ex As Exception
            Throw LANVOVEXError(ex, modProcedureName, g_modName)
        End Try
    End Sub
End Class
