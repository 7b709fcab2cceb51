' Gathers several cash entries into a Collection keyed by position. Callers fill the public
' MyCashInfo staging object and then call Add, which stores it and sets MyCashInfo to Nothing.
' NewCashInfoInit must therefore create a fresh one before the next entry. Entries are read back
' by 1-based index or through enumeration, and Dispose empties the collection.
Imports Solroza.Banking.CBS.Enums

Public Class bMultipleCashColl
    Inherits BusinessCommon
    Implements System.Collections.IEnumerable
    Implements IDisposable

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMultipleCashColl"

    Private disposed As Boolean = False

    Private mCollMultipleCash As Microsoft.VisualBasic.Collection
    Public MyCashInfo As bMultipleCashInfo
    Private intCount As Short


    Public ReadOnly Property Count() As Short
        Get
            Count = mCollMultipleCash.Count()
        End Get
    End Property

    Public Function Add() As Boolean
        Try
            ' The next key is one past the current count, so the third entry gets key 3. The Short
            ' is converted to the string key that Collection takes.
            intCount = Count + 1
            mCollMultipleCash.Add(Item:=MyCashInfo, key:=intCount)
            MyCashInfo = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)

        End Try
    End Function

    Public Function Item(ByRef iIndex As Short) As bMultipleCashInfo
        Try
            ' An index past the end gives a new empty bMultipleCashInfo instead of an error. An
            ' index below 1 still makes Collection throw, and that error is rethrown wrapped.
            If iIndex > mCollMultipleCash.Count Then
                Return New bMultipleCashInfo

            Else
                Return mCollMultipleCash.Item(iIndex)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Its return value is always Nothing; its only effect is to replace MyCashInfo with a new
    ''' blank entry.
    ''' </summary>
    Public Function NewCashInfoInit() As Object
        MyCashInfo = New bMultipleCashInfo
    End Function

    Public Sub New()
        MyBase.New()
        MyCashInfo = New bMultipleCashInfo
        mCollMultipleCash = New Collection
    End Sub

    Public Function NewEnum() As Object

        NewEnum = mCollMultipleCash.GetEnumerator()

    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCollMultipleCash.GetEnumerator
    End Function
#Region "IDisposable Support"

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
         System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The body runs once. Afterwards mCollMultipleCash is Nothing, so Count, Add and Item can no
    ''' longer be used.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then

                mCollMultipleCash.Clear()
                mCollMultipleCash = Nothing
            End If
            Me.disposed = True
            MyCashInfo = Nothing
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Plain record for one cash entry as stored by bMultipleCashColl, with public fields and no logic
''' or checks of its own.
''' </summary>
Public Class bMultipleCashInfo
    Public MBranchCode As Integer
    Public MAcno As Double
    Public MAcName As String
    Public MTrnType As Short
    Public MCheqDate As Object
    Public MCheqNo As Integer
    Public MParticulars As String
    Public MAmount As Decimal
    Public MOpr As Integer
    Public MEntryNode As Short
    Public MErrorStr As String

    Public MAutoNo As Integer
    Public MDepNo As Short
End Class
