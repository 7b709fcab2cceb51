' Keeps an in-memory collection of iIntroducer items for one account. GetRecords gets the
' account's rows from bIntroducer.GetList, and GetStrings flattens them into text with "^" between
' fields and "|" between records. FillCollection then empties the collection and parses that text
' back into items through Add. Items are keyed by NextFreeKey and can be read by position, deleted
' or enumerated. Option Strict is off here, which allows the late-bound Index comparison and the
' Object-to-number conversions in Add.
#Region " Option Statements "

Option Explicit On

#End Region

#Region " Imports Statements "

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

#End Region

Public Class bIntroducerColl
    Inherits BusinessCommon
    Implements System.Collections.IEnumerable

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntroducerColl"
    ''' <summary>
    ''' A Visual Basic Collection, so positions run from 1 to Count.
    ''' </summary>
    Private mcolIntroducer As New Collection

    ''' <summary>
    ''' Narrowed to Short, so a count above 32767 overflows.
    ''' </summary>
    Public ReadOnly Property Count() As Short
        Get
            Count = CType(mcolIntroducer.Count, Short)
        End Get
    End Property

    ''' <summary>
    ''' An index past Count returns a placeholder with numbers set to 1 and no Name instead of
    ''' failing. An index below 1 makes Collection.Item throw, and that error is wrapped.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As iIntroducer
        Try

            If (Index > mcolIntroducer.Count) Then
                Item = New iIntroducer
                Item.BranchCode = 1
                Item.Acno = 1
                Item.Name = Nothing
                Item.IntroducedByBranchCode = 1
                Item.IntroducedByAcno = 1
                Exit Function
            End If

            Item = CType(mcolIntroducer.Item(Index), iIntroducer)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)

        End Try
    End Function

    Public Function Delete(ByVal Index As Short) As Boolean
        Try

            mcolIntroducer.Remove(Index)

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Acno values pass through Int64, so fractions are rounded. Val turns non-numeric
    ''' IntroducedByAcno text into 0, but CType on an empty IntroducedByBranchCode throws.
    ''' </summary>
    Public Function Add(ByVal pBranchCode As Integer, ByVal pAcNo As Double,
                            ByVal pName As Object, _
                            ByVal pIntroducedByBranchCode As Object, ByVal pIntroducedByAcno As Object) As Boolean

        Dim objIntroducer As iIntroducer
        Dim iLotID As Short

        Try
            objIntroducer = New iIntroducer
            iLotID = CType(NextFreeKey(mcolIntroducer), Short)

            With objIntroducer
                .BranchCode = pBranchCode
                .Acno = CType(pAcNo, Int64)
                .Name = CType(pName, String)
                .IntroducedByBranchCode = CType(pIntroducedByBranchCode, Integer)
                .IntroducedByAcno = CType(Val(pIntroducedByAcno), Int64)
            End With

            mcolIntroducer.Add(objIntroducer, CStr(iLotID))

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try
    End Function

    Public Function NewEnum() As Object
        Dim ienum As Object
        ienum = mcolIntroducer.GetEnumerator
        Return ienum

    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator _
        Implements System.Collections.IEnumerable.GetEnumerator

        GetEnumerator = mcolIntroducer.GetEnumerator

    End Function

    Public Sub GetRecords(ByRef pAcNo As Double)

        Dim objIntroducer As bIntroducer
        Dim StrLotList As String

        Try
            objIntroducer = New bIntroducer
            StrLotList = GetStrings(objIntroducer.GetList(pAcNo), "^", "|")
            FillCollection(StrLotList)
            objIntroducer = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Clears first, so an empty list leaves the collection empty.
    ''' </summary>
    Private Sub FillCollection(ByRef strList As String)
        Dim i As Short

        Dim strTemp As Object, _
                StrLotFields As Object
        Dim ret As Boolean

        Try
            RemoveContents()

            If strList = "" Then GoTo ExitSub

            ' For example, "1^100^Ann^1^200|1^101^Bob^1^201" yields two items. A record with fewer
            ' than five fields fails at strTemp(4), and the items added before it stay in the
            ' collection.
            StrLotFields = Split(strList, "|")
            ' Each record needs at least five "^"-separated fields.
            For i = 0 To UBound(StrLotFields)

                strTemp = Split(StrLotFields(i), "^")
                ret = Add(strTemp(0), strTemp(1), strTemp(2), strTemp(3), strTemp(4))

            Next

ExitSub:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try
    End Sub

    Public Sub RemoveContents()

        Dim ctr As Object

        Try

            ' Counting down means each removal does not shift the positions still to be deleted.
            For ctr = mcolIntroducer.Count To 1 Step -1
                Delete(CType(ctr, Short))
            Next ctr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Sub

End Class
