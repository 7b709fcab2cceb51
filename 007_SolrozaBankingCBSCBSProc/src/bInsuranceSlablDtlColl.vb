' Holds an ordered, position-indexed set of bInsuranceSlabDtl objects for one account or customer
' security line, and fills that set from the database. GetRecords asks bInsuranceSlabDtl.GetList
' for the matching codes. FillCollection then clears the set and, for each positive code, loads a
' fresh MyObjInsSlabDtl through GetRecord and hands it to Add. Add stores whatever MyObjInsSlabDtl
' holds at that moment, so NewInsuranceDtlInit must run before the next member is loaded. The
' InsUpdInPool flag is shared by FillCollection and Add and decides whether Add also writes the
' new member back through InsertUpdateRecord.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bInsuranceSlablDtlColl
    Inherits BusinessCommon
    Implements System.Collections.IEnumerable

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInsuranceSlablDtlColl"

    ''' <summary>
    ''' Members are kept in a 1-based Collection, keyed by the first free number from their position
    ''' as text at the time they were added.
    ''' </summary>
    Private mcolInsuranceSlabDtl As New Collection               ' To keep property values.
    ''' <summary>
    ''' Add reads this flag on every call. FillCollection resets it for each record it finds, so the
    ''' value set for the last record stays in force for any later Add calls.
    ''' </summary>
    Private blnInsUpdInPool As Boolean 'If Inserted or Updated Record in POOL than True
    ''' <summary>
    ''' FillCollection copies this into each member's DummyNodeId when records are loaded for update
    ''' outside dummy mode, so it must be set before GetRecords is called.
    ''' </summary>
    Private mvarDummyNodeId As Short 'DummyNodeId

    ''' <summary>
    ''' This is the working member. Add stores this instance itself, and FillCollection replaces it
    ''' through NewInsuranceDtlInit before loading each record.
    ''' </summary>
    Public MyObjInsSlabDtl As New bInsuranceSlabDtl

    Public ReadOnly Property Count() As Short
        Get
            Count = mcolInsuranceSlabDtl.Count
        End Get
    End Property

    Public Property InsUpdInPool() As Boolean
        Set(ByVal Value As Boolean)
            blnInsUpdInPool = Value
        End Set
        Get
            InsUpdInPool = blnInsUpdInPool
        End Get
    End Property

    Public Property DummyNodeId() As Short
        Set(ByVal Value As Short)
            mvarDummyNodeId = Value
        End Set
        Get
            DummyNodeId = mvarDummyNodeId
        End Get
    End Property


    ''' <summary>
    ''' A position past Count returns a new, empty bInsuranceSlabDtl instead of failing: with 3
    ''' members, Item(5) gives a blank object. Position 0 or below reaches Collection.Item, which is
    ''' 1-based, so its error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As bInsuranceSlabDtl
        Try
            If Index > mcolInsuranceSlabDtl.Count Then
                Item = New bInsuranceSlabDtl
                Exit Function
            End If
            Item = mcolInsuranceSlabDtl.Item(Index)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Removes by 1-based position, which shifts every later member down by one. It returns True or
    ''' throws, and never returns False.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean
        Try
            mcolInsuranceSlabDtl.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' IsNewCustSecLine is read as a Boolean only when it is passed. Passing blnCstSecurityLine
    ''' selects the longer InsertUpdateRecord overload. The write happens only while InsUpdInPool is
    ''' True; otherwise the member is only kept in memory.
    ''' </summary>
    Public Function Add(ByRef UpdateMode As DataUpdateEnum, ByVal IsDummy As Boolean, Optional ByRef blnCstSecurityLine As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing) As Boolean
        Dim NewMember As bInsuranceSlabDtl 'To Create A New Member
        Dim lngNewKey As Short
        Dim blnNewCstSecLine As Boolean
        Try
            If Not IsNothing(IsNewCustSecLine) Then blnNewCstSecLine = IsNewCustSecLine
            'Get New Code Key
            lngNewKey = NextFreeKey(mcolInsuranceSlabDtl)
            NewMember = MyObjInsSlabDtl
            'Add the New Member To The Collection
            mcolInsuranceSlabDtl.Add(NewMember, CStr(lngNewKey))
            If blnInsUpdInPool Then
                'Add Code For Inserting Record In the Pool
                If IsNothing(blnCstSecurityLine) Then
                    NewMember.InsertUpdateRecord(UpdateMode, IsDummy)
                Else
                    NewMember.InsertUpdateRecord(UpdateMode, IsDummy, blnCstSecurityLine, blnNewCstSecLine)
                End If
            End If
            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try
    End Function

    'This procedure allows the For Each syntax to navigate this collection.
    Public Function NewEnum() As Object
        ' Returns the same enumerator as GetEnumerator, so members come out in position order.
        NewEnum = mcolInsuranceSlabDtl.GetEnumerator
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mcolInsuranceSlabDtl.GetEnumerator
    End Function

    ''' <summary>
    ''' When blnForUpdate is False, the caller's IsDummy is ignored and GetList is asked for
    ''' non-dummy data. Passing blnByCustNo selects the longer GetList overload with its value, and
    ''' FillCollection then receives True for that argument.
    ''' </summary>
    Public Sub GetRecords(ByVal pAcno_CustNo As Double, ByVal pLimitNo_SecId As Short, ByVal pSecuritySrNo As Short, ByRef blnForUpdate As Boolean, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing)
        'IsNewCustSecLine used in wat if operation is from Sanction Module and newly Cust No. is entered
        Dim blnNewCustSecLine As Boolean
        Try
            Dim obj As New bInsuranceSlabDtl
            Dim strList As String
            If Not IsNothing(IsNewCustSecLine) Then blnNewCustSecLine = IsNewCustSecLine
            'Get Records list
            If blnForUpdate Then
                If IsNothing(blnByCustNo) Then
                    ' GetStrings turns the returned list into the "|"-separated code string that
                    ' FillCollection splits.
                    strList = GetStrings(obj.GetList(pAcno_CustNo, pLimitNo_SecId, pSecuritySrNo, IsDummy), "^", "|")
                Else
                    strList = GetStrings(obj.GetList(pAcno_CustNo, pLimitNo_SecId, pSecuritySrNo, IsDummy, blnByCustNo, blnNewCustSecLine), "^", "|")
                End If
            Else
                If IsNothing(blnByCustNo) Then
                    strList = GetStrings(obj.GetList(pAcno_CustNo, pLimitNo_SecId, pSecuritySrNo, False), "^", "|")
                Else
                    strList = GetStrings(obj.GetList(pAcno_CustNo, pLimitNo_SecId, pSecuritySrNo, False, blnByCustNo, blnNewCustSecLine), "^", "|")
                End If
            End If
            'Build Collection
            If IsNothing(blnByCustNo) Then
                Call FillCollection(strList, pAcno_CustNo, pLimitNo_SecId, pSecuritySrNo, blnForUpdate, IsDummy)
            Else
                Call FillCollection(strList, pAcno_CustNo, pLimitNo_SecId, pSecuritySrNo, blnForUpdate, IsDummy, True, blnNewCustSecLine)
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' RemoveContents runs first, so each call replaces the previous contents, and an empty list
    ''' leaves the collection empty.
    ''' </summary>
    Private Sub FillCollection(ByRef strList As String, ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByRef SecuritySrNo As Short, ByVal blnForUpdate As Boolean, ByRef IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing)
        'IsNewCustSecLine used in wat if operation is from Sanction Module and newly Cust No. is entered
        Dim blnNewCustSecLine As Boolean
        Try
            If Not IsNothing(IsNewCustSecLine) Then blnNewCustSecLine = IsNewCustSecLine
            Dim obj As New bInsuranceSlabDtl
            Dim lngCode As Short
            Dim i As Short, blnFound As Boolean, strIndex As Object


            'Remove earlier data
            RemoveContents()

            If strList = "" Then Exit Sub 'No more records
            'Split array
            strIndex = Split(strList, "|")
            'Then add the data into the collection
            For i = 0 To UBound(strIndex)
                ' CShort throws on text that is not a number in the Short range.
                lngCode = CShort(strIndex(i))
                ' Codes of zero or below are skipped, as are codes for which GetRecord finds no
                ' row.
                If lngCode > 0 Then
                    'Assign new Object to public class object
                    NewInsuranceDtlInit()
                    If IsNothing(blnByCustNo) Then
                        ' Read-only loads always ask for non-dummy data. Dummy data is read only
                        ' when blnForUpdate and IsDummy are both True.
                        blnFound = MyObjInsSlabDtl.GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, lngCode, IIf(Not blnForUpdate, False, IsDummy))
                    Else
                        blnFound = MyObjInsSlabDtl.GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, lngCode, IIf(Not blnForUpdate, False, IsDummy), blnByCustNo, blnNewCustSecLine)
                    End If


                    If blnFound Then
                        ' Only records loaded for update outside dummy mode are flagged
                        ' InsertUpdate, tagged with this collection's DummyNodeId and written back
                        ' by the Add below. With blnForUpdate True and IsDummy False, every record
                        ' is written; any other pairing only keeps the records in memory.
                        blnInsUpdInPool = False
                        If blnForUpdate Then
                            If Not IsDummy Then
                                MyObjInsSlabDtl.Flag = DataUpdateEnum.InsertUpdate
                                MyObjInsSlabDtl.DummyNodeId = DummyNodeId
                                blnInsUpdInPool = True
                            End If
                        End If
                        If IsNothing(blnByCustNo) Then
                            ' Add is always called here with Insert mode and IsDummy True,
                            ' whatever IsDummy the caller gave.
                            Add(DataUpdateEnum.Insert, True)
                        Else
                            Add(DataUpdateEnum.Insert, True, blnByCustNo, blnNewCustSecLine)
                        End If
                    End If
                End If
            Next i

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes from the last position down to 1 so that earlier positions stay valid. Going upward
    ''' over 3 members would remove positions 1 and 2 and then find no member left at position 3.
    ''' </summary>
    Public Sub RemoveContents()
        Dim i As Object
        Try
            'Clear the collection
            If mcolInsuranceSlabDtl.Count > 0 Then
                For i = mcolInsuranceSlabDtl.Count To 1 Step -1
                    Call Delete(CShort(i))
                Next i
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Gives MyObjInsSlabDtl a new, empty instance, so the next load starts on a fresh object
    ''' rather than the member Add just stored.
    ''' </summary>
    Public Function NewInsuranceDtlInit()
        Try
            MyObjInsSlabDtl = New bInsuranceSlabDtl
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewInsuranceDtlInit", g_modName)
        End Try
    End Function

End Class
