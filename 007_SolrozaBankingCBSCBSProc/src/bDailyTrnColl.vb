' Holds a keyed Collection of bDailyTransactions built around one working object, MyObjDailyTrn.
' FillCollection clears the collection and splits a pipe-separated list of ids. For each id it
' creates a new working object, loads it, and stores it under the next free key through Add.
' Count, Item and Delete then read or remove entries by position.
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bDailyTrnColl
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDailyTrnColl"
    Private mcolDailyTrn As Collection
    ''' <summary>
    ''' Add stores this reference itself, so NewDailyTrnInit must run before each new entry, or
    ''' every entry points to the same object.
    ''' </summary>
    Public MyObjDailyTrn As New bDailyTransactions

    Public Sub NewDailyTrnInit()
        MyObjDailyTrn = New bDailyTransactions
    End Sub

    'UPGRADE_NOTE: Class_Initialize was upgraded to Class_Initialize_Renamed.
    Private Sub Class_Initialize_Renamed()
        mcolDailyTrn = New Collection

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public ReadOnly Property Count() As Short
        Get
            Count = mcolDailyTrn.Count
        End Get

    End Property

    ''' <summary>
    ''' An index past the end returns a new empty transaction instead of raising an error.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As bDailyTransactions
        If Index > mcolDailyTrn.Count Then
            Item = New bDailyTransactions
            Exit Function
        End If
        'UPGRADE_WARNING: Couldn't resolve default property of object Index.
        Item = mcolDailyTrn.Item(Index)
    End Function

    ''' <summary>
    ''' A numeric index removes by 1-based position, which moves every later entry down by one.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean

        mcolDailyTrn.Remove(Index)
        Delete = True

        'UPGRADE_NOTE: Object mcolDailyTrn.Item() may not be destroyed until it is garbage collected.
    End Function
    Public Function Add() As Boolean

        Try
            Dim vNewRecNo As Short
            Dim mDailyTransObj As New bDailyTransactions

            vNewRecNo = NextFreeKey(mcolDailyTrn)
            mDailyTransObj = MyObjDailyTrn
            mcolDailyTrn.Add(mDailyTransObj, CStr(vNewRecNo))

            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try
    End Function

    'UPGRADE_NOTE: Class_Terminate was upgraded to Class_Terminate_Renamed.
    Private Sub Class_Terminate_Renamed()

        RemoveContents()
    End Sub
    Public Sub RemoveContents()
        Dim I
        Try

            If mcolDailyTrn.Count > 0 Then
                ' Removing from the last position down keeps the positions still to be deleted
                ' valid.
                For I = mcolDailyTrn.Count To 1 Step -1
                    Delete(I)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Sub


    Public Function GetRecords(ByVal BranchID As Integer, ByVal lRecNo As Integer, ByVal vTrnDate As Date) As Boolean
        Dim dDailyTrnObj As dDailytransactions

        Try

            dDailyTrnObj = New dDailytransactions
            dDailyTrnObj = New dDailytransactions


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        End Try
    End Function

    Private Sub FillCollection(ByVal BranchID As Integer, ByVal strList As String, ByVal lRecNo As Integer, ByVal vTrnDate As Object)
        Dim I As Short, DailyTrnId As Short

        Dim DailyTrnIds
        Try

            Call RemoveContents()

            If strList = "" Then Exit Sub
            DailyTrnIds = Split(strList, "|")
            ' The loop stops before the last split piece, so a list ending in "|" skips its empty
            ' trailing piece.
            For I = 0 To UBound(DailyTrnIds) - 1
                'UPGRADE_WARNING: Couldn't resolve default property of object DailyTrnIds().
                DailyTrnId = DailyTrnIds(I)
                NewDailyTrnInit()
                ' Only ids whose record loads are added, so a failed load leaves no entry.
                If MyObjDailyTrn.GetRecord(BranchID, vTrnDate, DailyTrnId, Nothing, Nothing) Then
                    Add()
                End If
            Next I

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try
    End Sub

End Class
