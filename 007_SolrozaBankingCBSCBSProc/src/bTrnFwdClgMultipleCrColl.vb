' Keeps an ordered, keyed list of bTrnFwdClgMultipleCredit objects for one record number, branch
' and transaction date. GetRecords asks the data layer for a list of entry numbers. FillCollection
' then clears the list, loads each number into a fresh staging object through its GetRecord, and
' adds that object when the load succeeds. Add always takes the object held in
' MyObjTrnClgMultipleCr, so callers run NewTrnFwdClgMultipleCrInit, fill that object, then call
' Add.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums

Public Class bTrnFwdClgMultipleCrColl
    Inherits BusinessCommon
    Implements System.Collections.IEnumerable
    Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bTrnFwdClgMultipleCrColl"
    ''' <summary>
    ''' Staging object that Add puts into the list by reference. It must be replaced with
    ''' NewTrnFwdClgMultipleCrInit before the next Add, or the same instance ends up in the list
    ''' twice.
    ''' </summary>
    Public MyObjTrnClgMultipleCr As bTrnFwdClgMultipleCredit
    Private mcolTrnMultipleCr As Collection
    Public Sub NewTrnFwdClgMultipleCrInit()
        MyObjTrnClgMultipleCr = New bTrnFwdClgMultipleCredit
    End Sub

    Public Sub New()
        mcolTrnMultipleCr = New Collection
    End Sub

    Public ReadOnly Property Count() As Short
        Get
            Count = mcolTrnMultipleCr.Count()
        End Get
    End Property

    ''' <summary>
    ''' Index is compared with Count first, so a position past the end returns a new, empty
    ''' bTrnFwdClgMultipleCredit rather than an error. Positions are 1-based, so zero or a negative
    ''' value fails inside the Collection and is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As bTrnFwdClgMultipleCredit

        Try
            If Index > mcolTrnMultipleCr.Count() Then
                Return New bTrnFwdClgMultipleCredit
            End If
            Item = mcolTrnMultipleCr.Item((Index))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Removes by 1-based position, so every entry after it shifts down by one.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean

        Try
            mcolTrnMultipleCr.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", g_modName)
        End Try
    End Function


    Public Function Add() As Boolean

        Try
            Dim PRINDEX As Short 'this is the primay key for collection
            Dim tmpNew As bTrnFwdClgMultipleCredit

            ' The key is Count + 1, or the next number no entry holds.
            PRINDEX = NextFreeKey(mcolTrnMultipleCr)
            tmpNew = MyObjTrnClgMultipleCr
            mcolTrnMultipleCr.Add(tmpNew, PRINDEX)
            Add = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try
    End Function

    Public Function NewEnum() As Object

        NewEnum = mcolTrnMultipleCr.GetEnumerator

    End Function

    ''' <summary>
    ''' Lets callers walk the entries with For Each in the order they were added.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        GetEnumerator = mcolTrnMultipleCr.GetEnumerator

    End Function

    ''' <summary>
    ''' Deletion runs from the last position to the first, because each removal shifts the later
    ''' entries down. Going upward with a fixed bound would run past the end of the shrinking list.
    ''' </summary>
    Public Sub RemoveContents()
        Try
            Dim lCount As Object

            If mcolTrnMultipleCr.Count > 0 Then
                For lCount = mcolTrnMultipleCr.Count To 1 Step -1
                    Delete(lCount)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Sub

    Public Function GetRecords(ByVal BranchID As Integer, ByVal lRecNo As Integer, ByVal vTrnDate As Object) As Boolean

        Dim dTrnFwdClgMulCrList As Solroza.Banking.CBS.CBSData.dTrnForwardClgMultipleCredit

        Try
            dTrnFwdClgMulCrList = New Solroza.Banking.CBS.CBSData.dTrnForwardClgMultipleCredit
            Dim strList As String = GetStrings(dTrnFwdClgMulCrList.GetList(BranchID, lRecNo, vTrnDate), "^", "|")
            ' FillCollection first removes the entries of an earlier load, also for an empty list.
            FillCollection((BranchID), strList, (lRecNo), (vTrnDate))
            GetRecords = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        Finally
            dTrnFwdClgMulCrList = Nothing
        End Try
    End Function

    Private Sub FillCollection(ByVal BranchID As Integer, ByVal strList As String, ByVal lRecNo As Integer, ByVal vTrnDate As Object)
        Dim lNo As Short
        Dim intCount As Short
        Dim strRecords As Object

        Try
            RemoveContents()
            If strList = "" Then Exit Sub

            strRecords = Split(strList, "|")
            ' For "3|7" the entries 3 and 7 are loaded.
            For intCount = 0 To UBound(strRecords)
                ' Each piece must be a number in Short range; any other text makes CShort throw,
                ' and the error is rethrown through LANVOVEXError.
                lNo = CShort(strRecords(intCount))
                NewTrnFwdClgMultipleCrInit()
                ' Numbers whose GetRecord returns False are skipped, so Count can end up smaller
                ' than the number of pieces.
                If MyObjTrnClgMultipleCr.GetRecord(lRecNo, vTrnDate, BranchID, lNo) Then
                    Add()
                End If
            Next intCount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try
    End Sub
End Class
