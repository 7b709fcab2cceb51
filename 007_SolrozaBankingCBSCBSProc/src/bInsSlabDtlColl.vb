' Holds a keyed, in-memory list of insurance slab detail objects for one security and saves them
' as a batch. Callers build items through the public InsSlabDtlObj, calling NewInsuranceDtlInit
' before filling each one and Add after it. Alternatively, GetRecords fetches the stored rows,
' flattens them to a delimited string and rebuilds the list from that string through
' FillCollection. InsertUpdateRecord then walks the list in position order, numbering new items or
' merging edits into stored ones, and saves each. Exceptions are wrapped by LANVOVEXError with the
' method name and rethrown.
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bInsSlabDtlColl
    Inherits BusinessCommon
    Implements IEnumerable
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInsSlabDtlColl"
    Private mcolInsuranceSlabDtl As New Collection
    ''' <summary>
    ''' Scratch item that Add stores by reference. FillCollection and NewInsuranceDtlInit replace it
    ''' with a fresh object, so entries already stored are not overwritten.
    ''' </summary>
    Public InsSlabDtlObj As New bInsuranceSlabDetails
    Public ReadOnly Property Count() As Short
        Get
            Dim pCount As Short
            pCount = mcolInsuranceSlabDtl.Count()
            Return pCount
        End Get
    End Property
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim Index As Short
        Dim ObjInsuranceSlab As New bInsuranceSlabDetails
        Dim ObjDInsuranceSlab As New Solroza.Banking.CBS.CBSData.dInsuranceSlabDetails
        Try
            Dim i As Short
            ' Items are visited by position, from 1 to Count, so serial numbers follow the order
            ' in which items were added.
            For i = 1 To mcolInsuranceSlabDtl.Count()
                If UpdateMode = DataUpdateEnum.Insert Then
                    ObjInsuranceSlab = mcolInsuranceSlabDtl.Item(i)
                    ' Only the first item asks the data layer for the next serial, using that
                    ' item's account, limit, security code and security serial. Later items count
                    ' up from it, so a next serial of 5 gives three items 5, 6 and 7. The data
                    ' object is dropped after this single use.
                    If i = 1 Then
                        Index = ObjDInsuranceSlab.GetNextSerialNo(mcolInsuranceSlabDtl.Item(i).Acno, mcolInsuranceSlabDtl.Item(i).LimitNumber, mcolInsuranceSlabDtl.Item(i).SecurityCode, mcolInsuranceSlabDtl.Item(i).SecuritySrNo)
                        ObjDInsuranceSlab = Nothing
                    Else
                        Index = Index + 1
                    End If
                    ' In insert mode ObjInsuranceSlab is the collection's own object, so the
                    ' serial is set on the stored item itself.
                    ObjInsuranceSlab.SerialNo = Index
                ElseIf UpdateMode = DataUpdateEnum.Update Then
                    ' Update loads the stored row by all five keys into the working object. It
                    ' copies only the address, city, risk factor and remarks from the list item,
                    ' so other fields keep their stored values.
                    If ObjInsuranceSlab.GetRecord(mcolInsuranceSlabDtl.Item(i).Acno, mcolInsuranceSlabDtl.Item(i).LimitNumber, mcolInsuranceSlabDtl.Item(i).SecurityCode, mcolInsuranceSlabDtl.Item(i).SecuritySrNo, mcolInsuranceSlabDtl.Item(i).SerialNo) Then
                        With ObjInsuranceSlab
                            .Add1 = mcolInsuranceSlabDtl.Item(i).Add1
                            .Add2 = mcolInsuranceSlabDtl.Item(i).Add2
                            .City = mcolInsuranceSlabDtl.Item(i).City
                            .RiskFactor = mcolInsuranceSlabDtl.Item(i).RiskFactor
                            .Remarks = mcolInsuranceSlabDtl.Item(i).Remarks
                        End With
                    End If
                End If
                ' Saves the working object, which is the list item on insert and the reloaded
                ' record on update.
                ObjInsuranceSlab.InsertUpdateRecord(UpdateMode)
            Next i
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            ObjDInsuranceSlab = Nothing
            ObjInsuranceSlab = Nothing
        End Try
    End Function
    Public Function Item(ByRef Index As Object) As bInsuranceSlabDetails
        Try
            ' An index beyond Count yields a new empty detail object instead of raising; any other
            ' index goes straight to the collection.
            If Index > mcolInsuranceSlabDtl.Count Then
                Return New bInsuranceSlabDetails
            Else
                Return mcolInsuranceSlabDtl.Item(Index)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try
    End Function
    Public Function Delete(ByVal Index As Short) As Boolean
        Try
            mcolInsuranceSlabDtl.Remove(Index)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' The current InsSlabDtlObj is stored by reference under key Count + 1, or the next number
    ''' no member holds. Call NewInsuranceDtlInit before filling the next item, or both entries
    ''' share one object.
    ''' </summary>
    Public Function Add() As Boolean
        Try
            Dim Index As Short
            Index = NextFreeKey(mcolInsuranceSlabDtl)
            mcolInsuranceSlabDtl.Add(InsSlabDtlObj, CStr(Index))
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try
    End Function
    Public Function NewEnum() As Object
        NewEnum = mcolInsuranceSlabDtl.GetEnumerator
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        GetEnumerator = mcolInsuranceSlabDtl.GetEnumerator
    End Function
    Public Sub RemoveContents()
        Dim i As Object
        Try
            If mcolInsuranceSlabDtl.Count > 0 Then
                ' Removes from the last position down, so each remaining position stays valid
                ' while later items shift.
                For i = mcolInsuranceSlabDtl.Count To 1 Step -1
                    Delete(i)
                Next i
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Sub
    Public Function NewInsuranceDtlInit()
        Try
            ' Returns Nothing; its only effect is the fresh InsSlabDtlObj that the next Add will
            ' store.
            InsSlabDtlObj = New bInsuranceSlabDetails

            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewInsuranceDtlInit", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Records are split on "|" and fields on "^". The field order is account, limit number,
    ''' security code, security serial and slab serial. Records that GetRecord cannot find are
    ''' dropped.
    ''' </summary>
    Private Sub FillCollection(ByRef strList As String)
        Try
            Dim i As Short
            Dim strRecord As Object
            Dim arr As Object
            ' The list is emptied first, so an empty input string leaves it empty rather than
            ' unchanged.
            Call RemoveContents()
            If strList = vbNullString Then Exit Sub
            arr = Split(strList, "|")
            For i = 0 To UBound(arr)
                ' A new object for each record keeps every stored entry distinct.
                InsSlabDtlObj = New bInsuranceSlabDetails
                strRecord = Split(arr(i), "^")
                ' Val reads non-numeric text as 0, and CShort raises when a value falls outside
                ' the Short range; the error comes back wrapped.
                If InsSlabDtlObj.GetRecord(Val(strRecord(0)), CShort(Val(strRecord(1))), CShort(Val(strRecord(2))), CShort(Val(strRecord(3))), CShort(Val(strRecord(4)))) Then
                    Add()
                End If
            Next i
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try
    End Sub

    Public Function GetRecords(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short) As String
        Dim rsTranche As DataTable
        Dim ObjInsurance As bInsuranceSlabDetails
        Dim strList As String
        Try
            ObjInsurance = New bInsuranceSlabDetails
            strList = ""
            ' Only a security serial of 0 loads anything. Any other value returns an empty string
            ' and leaves the list as it was.
            If pSecuritySrNo = 0 Then
                rsTranche = ObjInsurance.GetList(pAcNo, pLimitNumber, pSecurityCode, pSecuritySrNo)
                ' Rows are joined with the same field and record separators that FillCollection
                ' splits on, so the returned string and the rebuilt list describe the same
                ' records.
                strList = GetStrings(rsTranche, "^", "|")
                FillCollection(strList)
            End If
            GetRecords = strList
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        Finally
            ObjInsurance = Nothing
            rsTranche = Nothing
        End Try
    End Function
End Class
