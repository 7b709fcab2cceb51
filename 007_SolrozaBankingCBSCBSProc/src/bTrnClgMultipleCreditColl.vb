' Keeps bTrnClgMultipleCredit entries in a VB Collection and loads them as a batch for one branch,
' record number and date. GetRecords gets a list from dTrnClgMultipleCredit and passes it through
' GetStrings. FillCollection then empties the collection and splits that string on |. Each piece
' is loaded as a credit serial into a fresh instance made by NewTrnClgMultipleCrInit and stored
' with Add. MyObjTrnClgMultipleCr is the staging instance those two calls share, and enumeration
' is handed to the underlying collection.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

Public Class bTrnClgMultipleCreditColl
	Inherits BusinessCommon
	Implements System.Collections.IEnumerable
	
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnClgMultipleCreditColl.vb"
	
	Public MyObjTrnClgMultipleCr As bTrnClgMultipleCredit
	Private mcolTrnMultipleCr As Collection
	
	Public Sub NewTrnClgMultipleCrInit()
		
		MyObjTrnClgMultipleCr = New bTrnClgMultipleCredit
		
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
	''' Positions start at 1. An Index above Count returns a new blank entry instead of failing,
	''' while 0 or below reaches Collection.Item, whose error is rethrown.
	''' </summary>
	Public Function Item(ByRef Index As Object) As bTrnClgMultipleCredit
		
        Try
            If Index > mcolTrnMultipleCr.Count() Then
                Return New bTrnClgMultipleCredit
            Else
                Item = CType(mcolTrnMultipleCr.Item(Index), bTrnClgMultipleCredit)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
		Finally
		End Try
		
	End Function
	
	''' <summary>
	''' A Short argument makes Collection.Remove treat Index as a position, not a key, so later
	''' entries shift down one place.
	''' </summary>
	Public Function Delete(ByVal Index As Short) As Boolean
		
        Try
            mcolTrnMultipleCr.Remove(Index)
            Delete = True

        Catch ex As Exception
			Throw LANVOVEXError(ex, "Delete", g_modName)
		Finally
		End Try
		
	End Function
	
	''' <summary>
	''' This stores the current MyObjTrnClgMultipleCr under the key Count+1, or the next number
	''' no entry holds. Call NewTrnClgMultipleCrInit before each Add, or the same instance is
	''' stored again.
	''' </summary>
	Public Function Add() As Boolean
		
        Try
            Dim intIndex As Short
            Dim objTrnClgMultipleCr As bTrnClgMultipleCredit

            intIndex = NextFreeKey(mcolTrnMultipleCr)
            objTrnClgMultipleCr = MyObjTrnClgMultipleCr
            mcolTrnMultipleCr.Add(objTrnClgMultipleCr, intIndex)
            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        Finally
        End Try
    End Function
	
	Public Function NewEnum() As Object
		
        NewEnum = mcolTrnMultipleCr.GetEnumerator
		
	End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mcolTrnMultipleCr.GetEnumerator
    End Function
 	
	Public Sub RemoveContents()
		
		Dim I As Object
		
		Try
            ' Runs from the last position down because each Delete shifts later entries; a forward
            ' loop would skip every other one.
            If mcolTrnMultipleCr.Count > 0 Then
                For I = mcolTrnMultipleCr.Count To 1 Step -1
                    Delete(I)
                Next
            End If
        Catch ex As Exception
			Throw LANVOVEXError(ex, "RemoveContents", g_modName)
		Finally
		End Try
		
	End Sub
	
	''' <summary>
	''' If the data layer returns an empty list, FillCollection is skipped, the existing entries
	''' are left unchanged and False is returned. True is returned when entries are loaded.
	''' </summary>
	Public Function GetRecords(ByVal BranchID As Integer, ByVal lRecNo As Integer, ByVal vTrnDate As Object) As Boolean
		
		Dim sStr As String
		
		Dim objData As dTrnClgMultipleCredit ' To Fetch the Records from Db.
		
        Try
            objData = New dTrnClgMultipleCredit()
            sStr = GetStrings(objData.GetList(BranchID, lRecNo, vTrnDate), "^", "|")
            If sStr <> "" Then
                FillCollection(BranchID, sStr, lRecNo, vTrnDate)
                GetRecords = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    Private Sub FillCollection(ByVal BranchID As Integer, ByVal strList As String, ByVal lRecNo As Integer, ByVal vTrnDate As Object)


        Dim arr As Object
        Dim arrIndex As Short
        Dim strKey As Short

        Try

            ' The collection is emptied before the empty-list check, so an empty list string
            ' leaves it empty.
            RemoveContents()
            If strList = "" Then Exit Sub

            arr = Split(strList, "|")

            For arrIndex = 0 To UBound(arr)
                ' Each piece must convert to Short; a non-numeric piece throws and is rethrown
                ' through LANVOVEXError.
                strKey = CShort(arr(arrIndex))
                ' A fresh instance per serial keeps each stored entry distinct; serials whose
                ' GetRecord returns False are skipped.
                NewTrnClgMultipleCrInit()
                If MyObjTrnClgMultipleCr.GetRecord(lRecNo, vTrnDate, BranchID, strKey) = True Then
                    Add()
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        Finally
        End Try

    End Sub

End Class
