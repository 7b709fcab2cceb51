' Gathers clearing booking entries into one Collection keyed by position, where each entry is
' either a bClearingTransactions or a bForwardBooking. The value of IsFwdBook at the moment of Add
' decides which staging object is stored and then set to Nothing. The matching init method must
' therefore be called before each entry. Readers must pick Item or ItemFwdBook to match the type
' stored at each index.
Imports Solroza.Banking.CBS.Enums

Public Class bMultipleChqBookingClg
    Inherits BusinessCommon
    Implements System.Collections.IEnumerable

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntroducerColl"

    Private mBookingClg As Microsoft.VisualBasic.Collection
    Public MyBookingClg As bClearingTransactions
    Public MyFwdBookingClg As bForwardBooking
    Public IsFwdBook As Boolean
    Private intCount As Short

    ''' <summary>
    ''' Unlike bMultipleCashColl, the constructor creates no staging object, so one of the two init
    ''' methods must run before the first Add.
    ''' </summary>
    Public Sub NewInitBookingClg()
        MyBookingClg = New bClearingTransactions
    End Sub

    Public Sub NewFwdBookingInit()
        MyFwdBookingClg = New bForwardBooking
    End Sub
    Public Sub New()
        MyBase.New()
        mBookingClg = New Collection
    End Sub
    Public ReadOnly Property Count() As Short
        Get
            Count = mBookingClg.Count()
        End Get
    End Property
    Public Function Add() As Boolean
        Try
            ' The key is the new 1-based position, so the first entry gets key 1, whichever of the
            ' two types is stored.
            intCount = Count + 1
            If Not IsFwdBook Then
                mBookingClg.Add(Item:=MyBookingClg, key:=intCount)
                MyBookingClg = Nothing
            Else

                mBookingClg.Add(Item:=MyFwdBookingClg, key:=intCount)
                MyFwdBookingClg = Nothing

            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Past the end this returns a new empty bClearingTransactions. Otherwise the stored Object is
    ''' converted to bClearingTransactions, so the entry at iIndex must be of that type.
    ''' </summary>
    Public Function Item(ByRef iIndex As Short) As bClearingTransactions
        Try
            If iIndex > mBookingClg.Count Then
                Return New bClearingTransactions
            Else
                Return mBookingClg.Item(iIndex)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Forward booking counterpart of Item: past the end it gives a new bForwardBooking, and
    ''' otherwise it converts the stored entry to that type. Its errors are also tagged "Item".
    ''' </summary>
    Public Function ItemFwdBook(ByRef iIndex As Short) As bForwardBooking
        Try
            If iIndex > mBookingClg.Count Then
                Return New bForwardBooking
            Else
                Return mBookingClg.Item(iIndex)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try
    End Function
    Public Function NewEnum() As Object

        NewEnum = mBookingClg.GetEnumerator()

    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        GetEnumerator = mBookingClg.GetEnumerator

    End Function

End Class
