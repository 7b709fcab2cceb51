' Builds and manages the list for one account from database rows. GetRecords asks
' bGuardian.GetList for the rows and flattens them into a "^"-separated, "|"-terminated string.
' FillCollection then clears the list and parses that string back into items through Add. Item and
' Delete work on positions in the list.
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' In-memory list of iGuardian items. Each item's key is its 1-based position at the time it was
''' added, as a string, or the next number no item holds.
''' </summary>
Public Class bGuardianColl
    Inherits BusinessCommon
    Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bGuardianColl"


    ''' <summary>
    ''' Visual Basic Collection created in the constructor, so every method can rely on it.
    ''' </summary>
    Private mcolGuardian As Collection

    Private Sub Class_Initialize_Renamed()
        mcolGuardian = New Collection
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub


    Public ReadOnly Property Count() As Short
        Get
            Count = mcolGuardian.Count()
        End Get
    End Property

    ''' <summary>
    ''' An Index above Count returns a new placeholder with Auto, branchcode, Acno and DepositNumber
    ''' set to 1 and Name set to Nothing, and that placeholder is not added. Any other Index is
    ''' looked up by position if it is a number and by key if it is a string.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As iGuardian

        Try

            If Index > mcolGuardian.Count Then

                Item = New iGuardian
                Item.Auto = 1
                Item.branchcode = 1
                Item.Acno = 1
                Item.Name = Nothing
                Item.DepositNumber = 1
                Exit Function

            End If
            Item = CType(mcolGuardian.Item(Index), iGuardian)

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' The remaining keys are not renumbered. Add's next key is Count+1, or the next number no
    ''' item holds.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean
        ' A Short index removes by position, so after earlier deletions an item's position and its
        ' key can differ.
        mcolGuardian.Remove(Index)
        Delete = True

    End Function

    Public Function Add(ByVal pAuto As Object, ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pName As Object, Optional ByRef pDepositNumber As Object = Nothing) As Boolean
        Dim ItemCount As Short
        Dim objItem As iGuardian

        Try

            objItem = New iGuardian
            ItemCount = NextFreeKey(mcolGuardian)
            objItem = New iGuardian
            With objItem
                .Auto = pAuto
                .branchcode = pBranchCode
                .Acno = pAcNo
                .Name = pName

                ' An omitted deposit number is stored as 0.
                If IsNothing(pDepositNumber) Then
                    .DepositNumber = 0
                Else
                    .DepositNumber = pDepositNumber
                End If

            End With
            ' A key that is already in use would make Collection.Add throw.
            Call mcolGuardian.Add(objItem, CStr(ItemCount))
            Add = True

            'UPGRADE_NOTE: Object objItem may not be destroyed until it is garbage collected.
            objItem = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try


    End Function

    Private Sub Class_Terminate_Renamed()
        Call RemoveContents()
    End Sub

    Public Sub GetRecords(ByVal pAcNo As Double, Optional ByRef SerialNumber As Object = Nothing)
        Dim strList As String
        Dim i As Short
        Dim clsCol As New bGuardian
        Dim rsTmp As New DataTable

        Try

            If IsNothing(SerialNumber) Then
                i = 0
            Else
                i = SerialNumber
            End If

            clsCol = New bGuardian

            rsTmp = clsCol.GetList(pAcNo, i)
            ' FillCollection takes each record with its closing "|"; no rows (Nothing) give "".
            strList = GetStrings(rsTmp, "^", "|")
            If strList <> "" Then strList = strList & "|"
            Call FillCollection(strList)

            clsCol = Nothing

            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        End Try

    End Sub

    Private Sub FillCollection(ByRef strList As String)

        Dim mIndex As Short
        Dim mState As Object
        Dim lResult As Boolean
        Try


            ' Clearing first means the list holds only this string's records, and an empty string
            ' leaves the list empty.
            Call RemoveContents()

            If strList = "" Then

                Exit Sub

            End If

            mState = Split(strList, "|")

            ' The closing "|" leaves an empty last element, which the loop skips by stopping at
            ' UBound - 1. For example, "a^b^c^d^e|" splits into two elements, UBound is 1, and
            ' only element 0 is parsed.
            For mIndex = 0 To UBound(mState) - 1

                Dim str As Object
                ' Fields by position are 0 Auto, 1 BranchCode, 2 Acno, 3 Name and 4 DepositNumber.
                ' A record with fewer than five fields throws when it is indexed.
                str = Split(mState(mIndex), "^")
                lResult = Add(str(0),
                                str(1),
                                CType(str(2), Double), str(3),
                                str(4))

            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try

    End Sub

    Public Sub RemoveContents()

        Dim i As Object

        Try

            If mcolGuardian.Count > 0 Then
                ' Counting down from Count keeps every remaining position valid, because deleting
                ' upward would shift later items left and skip them.
                For i = mcolGuardian.Count To 1 Step -1
                    Call Delete(i)
                Next
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try

    End Sub
End Class
