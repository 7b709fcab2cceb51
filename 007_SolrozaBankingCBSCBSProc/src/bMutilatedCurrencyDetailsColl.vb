' Keeps an in-memory, 1-based list of bMutilatedCurrencyDetails items that belong to one master
' record, identified by MasterAuto. FillCollection clears the list and rebuilds it from the data
' layer's rows for that master. SaveCollection matches each item against a fresh copy of those
' rows by Auto, updates the rows it finds, appends new ones and sends the table back in a single
' data layer call. Add, Delete, Remove and Clear change only the in-memory list, so rows already
' in the database change only through SaveCollection.
Option Strict On
Option Explicit On
Imports System
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bMutilatedCurrencyDetailsColl
    Inherits BusinessCommon
    Implements System.Collections.IEnumerable
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMutilatedCurrencyDetailsColl"

    Public ErrorStr As String

    ''' <summary>
    ''' A Visual Basic Collection, so valid indexes run from 1 to Count.
    ''' </summary>
    Private mvarColl As New Collection

    Private mvarMasterAuto As Integer
    Public Property MasterAuto() As Integer
        Get
            MasterAuto = mvarMasterAuto
        End Get
        Set(ByVal value As Integer)
            mvarMasterAuto = value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mvarColl.Count
        End Get
    End Property

    ''' <summary>
    ''' An index outside 1..Count returns a new blank item instead of throwing. Example: with 2
    ''' items, Item(0) and Item(3) both return blank items.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As bMutilatedCurrencyDetails

        Try
            If Index < 1 OrElse Index > mvarColl.Count Then
                Item = New bMutilatedCurrencyDetails
                Exit Function
            End If

            If IsNothing(mvarColl.Item(Index)) Then Item = Nothing Else Item = CType(mvarColl.Item(Index), bMutilatedCurrencyDetails)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same effect as Remove; an invalid index makes Collection.Remove throw, and that exception is
    ''' wrapped.
    ''' </summary>
    Public Function Delete(ByVal Index As Integer) As Boolean
        Try
            mvarColl.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The new item takes the collection's current MasterAuto and AutoNo 0, so SaveCollection will
    ''' insert it as a new row.
    ''' </summary>
    Public Function Add(ByVal Denomination As Integer, ByVal SeriesNo As String, ByVal Explanation As String) As Boolean
        'Purpose : Adds a new Item to the objects collection.
        'Input   : User-defined
        'Output  : True/False. The mvarcoll is also modified
        'Meant for CLASSES AND PARENT CLASSES
        Dim clsTran As bMutilatedCurrencyDetails
        Try
            clsTran = New bMutilatedCurrencyDetails
            With clsTran
                .MasterAuto = MasterAuto
                .Denomination = Denomination
                .SeriesNo = SeriesNo
                .Explanation = Explanation
            End With
            mvarColl.Add(clsTran)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ADD", gModuleName)
        End Try
    End Function
    Public Function Add(ByVal MutCurrDetails As bMutilatedCurrencyDetails) As Boolean
        'Purpose : Adds a new Item to the objects collection.
        'Input   : User-defined
        'Output  : True/False. The mvarcoll is also modified
        'Meant for CLASSES AND PARENT CLASSES
        Try
            ' Passing Nothing adds a blank item rather than failing.
            If IsNothing(MutCurrDetails) Then MutCurrDetails = New bMutilatedCurrencyDetails
            mvarColl.Add(MutCurrDetails)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ADD", gModuleName)
        End Try
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mvarColl.GetEnumerator
    End Function
    Public Function Remove(ByVal Index As Integer) As Boolean
        Try
            mvarColl.Remove(Index)
            Remove = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Remove", gModuleName)
        End Try
    End Function
    Public Sub Clear()
        Try
            mvarColl.Clear()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Clear", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Sets MasterAuto first so items added afterwards and later saves use the same master.
    ''' </summary>
    Public Function FillCollection(ByVal MasterAuto As Integer) As Boolean
        'Purpose : Fills the rsdata with the rows in the database and then fills the microsoft.visualbasic.collection

        Dim rsData As DataTable
        Dim conData As dMutilatedCurrencyDetails
        Dim objDetails As bMutilatedCurrencyDetails
        Dim dr As DataRow

        Try

            Me.MasterAuto = MasterAuto
            ' Clearing first keeps repeated calls from duplicating items.
            Call Clear()

            conData = New dMutilatedCurrencyDetails
            rsData = conData.GetList(MasterAuto)
            If Not IsNothing(rsData) AndAlso rsData.Rows.Count > 0 Then

                For Each dr In rsData.Rows
                    objDetails = New bMutilatedCurrencyDetails
                    ' Each item keeps its database key, which lets SaveCollection update the row
                    ' instead of inserting a copy.
                    objDetails.AutoNo = CInt(dr("Auto"))
                    objDetails.MasterAuto = MasterAuto
                    objDetails.Denomination = CInt(dr("Denomination"))
                    objDetails.SeriesNo = dr("SeriesNo").ToString
                    objDetails.Explanation = dr("Explanation").ToString
                    Call Me.Add(objDetails)
                Next dr
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is not used; whether a row is inserted or updated depends on each item's AutoNo.
    ''' </summary>
    Public Function SaveCollection(ByVal UpdateMode As DataUpdateEnum) As Boolean
        'Purpose: To save all the modified records
        'Input  : updatemode (ignored)
        'Output : True/False
        'Meant for Transaction/parent classes only

        Dim rsData As DataTable
        Dim dr As DataRow
        Dim conDetails As dMutilatedCurrencyDetails
        Dim clsDetails As bMutilatedCurrencyDetails

        Dim mRows() As DataRow
        Dim i As Integer

        SaveCollection = False
        Try
            ' An empty list, or a master not yet saved (MasterAuto <= 0), returns True without
            ' calling the data layer.
            If mvarColl.Count = 0 Then 'No items in the collection
                SaveCollection = True
                Exit Function
            End If
            If MasterAuto <= 0 Then
                SaveCollection = True
                Exit Function
            End If
            'Loop through the items and save them one by one
            conDetails = New dMutilatedCurrencyDetails
            rsData = conDetails.GetList(MasterAuto)
            For i = 1 To mvarColl.Count
                clsDetails = Item(i)
                ' AutoNo 0 means a new row; any other value is looked up among the master's
                ' current rows.
                If clsDetails.AutoNo = 0 Then
                    dr = rsData.NewRow
                Else
                    ' Example: with database rows Auto 5 and 7 and items with AutoNo 5 and 0, row
                    ' 5 is updated in place, a new row is appended, and row 7 is sent back
                    ' unchanged.
                    mRows = rsData.Select("Auto=" & clsDetails.AutoNo)
                    If mRows.Length > 0 Then
                        dr = mRows(0)
                    Else
                        dr = rsData.NewRow
                        ' A key that is not found under this master is treated as new: it is reset
                        ' to 0 so the row is appended below.
                        clsDetails.AutoNo = 0
                    End If
                End If
                ' Every row is stamped with the collection's MasterAuto, whatever the item itself
                ' holds.
                dr("MasterAuto") = MasterAuto
                dr("Denomination") = clsDetails.Denomination
                If String.IsNullOrEmpty(clsDetails.SeriesNo) OrElse clsDetails.SeriesNo.Trim = "" Then
                    dr("SeriesNo") = DBNull.Value
                Else
                    ' Non-blank text is stored as given, without the trimming that
                    ' bMutilatedCurrencyDetails.FillRs applies.
                    dr("SeriesNo") = clsDetails.SeriesNo
                End If
                If String.IsNullOrEmpty(clsDetails.Explanation) OrElse clsDetails.Explanation.Trim = "" Then
                    dr("Explanation") = DBNull.Value
                Else
                    dr("Explanation") = clsDetails.Explanation
                End If
                ' Only new rows are added; matched rows are already in the table and were changed
                ' in place.
                If clsDetails.AutoNo = 0 Then
                    rsData.Rows.Add(dr)
                End If
            Next i
            'save the details now
            SaveCollection = conDetails.InsertUpdateRecord(rsData)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveCollection", gModuleName)
        End Try
    End Function

End Class
