' Wraps one balance sheet head row for the business layer. GetRecord asks dBalanceSheetHeadEntry
' for a row by code, copies it into the Code, Descr, BalanceSheetType and IndexID properties, and
' keeps the table in rsMain. InsertUpdateRecord later writes the properties back into the first
' row of that same table and passes it to the data layer, so the object must be loaded, or have
' Code set, before a save. The list, next-code, delete and index-removal calls forward to a fresh
' data object on each call and keep no state.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bBalanceSheetHeadEntry
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBalanceSheetHeadEntry"

    Private mvarCode As Long

    Public Property Code() As Long
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Long)
            mvarCode = Value
        End Set
    End Property

    Private mvarDescr As String

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    Private mvarBalanceSheetType As Int32

    Public Property BalanceSheetType() As Int32
        Get
            BalanceSheetType = mvarBalanceSheetType
        End Get
        Set(ByVal Value As Int32)
            mvarBalanceSheetType = Value
        End Set
    End Property

    Private mvarIndexID As Long

    Public Property IndexID() As Long
        Get
            IndexID = mvarIndexID
        End Get
        Set(ByVal Value As Long)
            mvarIndexID = Value
        End Set
    End Property

    ''' <summary>
    ''' Table held between GetRecord and InsertUpdateRecord. FillProperties and FillRs both work
    ''' only on its first row, so a table with no rows makes them throw.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Nulls read back as 0 or an empty string, the inverse of FillRs, so a null Code column loads
    ''' as Code = 0 and saves back as null.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
                BalanceSheetType = IIf(IsDBNull(.Rows(0).Item("BalanceSheetType")), 0, .Rows(0).Item("BalanceSheetType"))

                IndexID = IIf(IsDBNull(.Rows(0).Item("IndexID")), 0, .Rows(0).Item("IndexID"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Zero and the empty string stand for null here: Code = 0 stores DBNull, so these
                ' fields can't hold a real 0 or empty text in the row.
                .Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Rows(0).Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                .Rows(0).Item("BalanceSheetType") = IIf(BalanceSheetType = 0, DBNull.Value, BalanceSheetType)

                .Rows(0).Item("IndexID") = IIf(IndexID = 0, DBNull.Value, IndexID)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row came back. With no row the properties keep their earlier
    ''' values, but rsMain is still replaced by the empty table, so a later InsertUpdateRecord won't
    ''' reload by Code.
    ''' </summary>
    Function GetRecord(ByVal pCode As Integer, Optional ByVal sQuery As Object = Nothing) As Boolean
        Dim dData As dBalanceSheetHeadEntry

        Try
            dData = New dBalanceSheetHeadEntry
            rsMain = dData.GetRecord(pCode, "")

            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the current Code only when no table is held yet. In NewRecord mode a blank row is
    ''' placed first, where FillRs writes the properties. Update mode needs a loaded row.
    ''' </summary>
    Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dData As dBalanceSheetHeadEntry

        Try
            dData = New dBalanceSheetHeadEntry
            ' A table already held from GetRecord is reused as is, so saving after loading code 7
            ' and then changing Code puts the new values into the row loaded for 7.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                rsMain = dData.GetRecord(Me.Code, "")
            End If

            ' InsertAt index 0 rather than Add, because FillRs always writes to Rows(0). Any rows
            ' already loaded shift down and stay in the table passed to the data layer.
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim dr As DataRow
                dr = rsMain.NewRow()
                rsMain.Rows.InsertAt(dr, 0)
            End If
            Call FillRs()
            InsertUpdateRecord = dData.InsertUpdateRecord(rsMain)
            dData = Nothing
            If InsertUpdateRecord = True Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves a caller-built table directly, leaving rsMain and the properties out of it entirely.
    ''' </summary>
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim dData As dBalanceSheetHeadEntry
        Try
            dData = New dBalanceSheetHeadEntry
            InsertUpdateRecord = dData.InsertUpdateRecord(dt)
            dData = Nothing
            If InsertUpdateRecord = True Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function

    Function GetList(ByVal enBSType As EnumClass.BalanceSheetEnum) As DataTable
        Dim dData As dBalanceSheetHeadEntry

        Try
            dData = New dBalanceSheetHeadEntry
            GetList = dData.GetList(enBSType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the start and end balance sheet types straight through, and
    ''' dBalanceSheetHeadEntry.GetListFromTo decides what range they select.
    ''' </summary>
    Function GetListFromTo(ByVal sEnBSType As EnumClass.BalanceSheetEnum, ByVal eEnBSType As EnumClass.BalanceSheetEnum) As DataTable
        Dim dData As dBalanceSheetHeadEntry

        Try
            dData = New dBalanceSheetHeadEntry
            GetListFromTo = dData.GetListFromTo(sEnBSType, eEnBSType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function

    Function GetNextCode() As Long
        Dim dData As dBalanceSheetHeadEntry

        Try
            dData = New dBalanceSheetHeadEntry
            Return dData.GetNextCode()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both deletion calls take a group code rather than the loaded Code, and they leave rsMain and
    ''' the properties untouched.
    ''' </summary>
    Function DeleteGroup(ByVal pGroupCode As Long) As Boolean
        Dim dData As dBalanceSheetHeadEntry
        Try
            dData = New dBalanceSheetHeadEntry
            DeleteGroup = dData.DeleteGroup(pGroupCode)
            dData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteGroup", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's Boolean, as DeleteGroup does, and any exception is rethrown through
    ''' LANVOVEXError with this method's name.
    ''' </summary>
    Function RemoveAllIndex(ByVal pGroupCode As Long) As Boolean
        Dim dData As dBalanceSheetHeadEntry

        Try
            dData = New dBalanceSheetHeadEntry
            RemoveAllIndex = dData.RemoveAllIndex(pGroupCode)
            dData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function

End Class
