' Loads and saves one code-and-description record through a dFileMaster data object, copying
' values between the two properties and the first row of rsMain. A record is loaded with
' GetRecord, and InsertUpdateRecord writes it back.
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bFileMaster
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFileMaster"

    Private mvarCode As Integer
    Private mvarDescr As String

    Private rsMain As New DataTable

    Public Property Code() As Integer
        Get
            Return mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Return mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    Private Sub FillProperties()

        Try
            With rsMain
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
            End With
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Only Descr is copied into the row, and an empty string is stored as DBNull. Code is not
    ''' written here.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0).Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
            End With
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' FileCode is passed by reference but is not changed here. The function returns False when no
    ''' row is found, leaving the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByRef FileCode As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim ldata As New dFileMaster

        Try

            ldata = New dFileMaster
            rsMain = ldata.GetRecord(FileCode)
            If (rsMain.Rows.Count) Then
                FillProperties()
                Return True
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim ldata As New dFileMaster
        Dim ldr As DataRow
        Dim lErrCode As Boolean

        Try

            ldata = New dFileMaster

            If rsMain Is Nothing Then rsMain = New DataTable

            ' For an insert, the table is loaded using the current Code and a new row is appended.
            ' FillRs writes row 0, which is the new row only when that lookup returned no rows.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Call GetRecord(Code)
                ldr = rsMain.NewRow
                rsMain.Rows.Add(ldr)
            End If

            FillRs()
            ' For an update, rsMain must already hold the row loaded by GetRecord.
            lErrCode = ldata.InsertUpdateRecord(rsMain)
            ldata = Nothing
            Return lErrCode

        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", g_modName)
        End Try

    End Function

End Class
