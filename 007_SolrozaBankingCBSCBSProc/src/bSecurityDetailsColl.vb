' Loads, holds and clears a keyed list of bSecurityDetails records for one account or customer
' number and one limit or security id. GetRecords asks bSecurityDetails.GetList for the serial
' numbers and joins them into a pipe-separated string. FillCollection empties the list and, for
' each positive serial number, creates a record in MyObjSecDtl, loads it with GetRecord and stores
' it through Add. MyObjSecDtl is the hand-off slot between NewSecurityDtlInit, the load and Add,
' which clears it after storing. The blnInsUpdInPool flag, shared with Add, decides whether Add
' also writes each stored record back through InsertUpdateRecord.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bSecurityDetailsColl
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
#Region " Module Constants "
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityDetailsColl"
#End Region
#Region " Variable Declarations "
    ''' <summary>
    ''' Keyed VB Collection of bSecurityDetails; Item and Delete address it by 1-based position,
    ''' while Add stores each item under the string form of the key NextFreeKey returns.
    ''' </summary>
    Private mcolSecurityDt As Collection
    ''' <summary>
    ''' Staging slot for one record: NewSecurityDtlInit creates it, the caller or FillCollection
    ''' fills it, and Add stores it and sets it back to Nothing, so each new record needs another
    ''' NewSecurityDtlInit call first.
    ''' </summary>
    Public MyObjSecDtl As bSecurityDetails
    ''' <summary>
    ''' When True, Add also writes the record it just stored through that record's
    ''' InsertUpdateRecord; FillCollection sets it True only for records loaded for update that are
    ''' not dummy.
    ''' </summary>
    Private blnInsUpdInPool As Boolean
    ''' <summary>
    ''' Copied onto every record FillCollection loads, both before GetRecord and again after a
    ''' successful load.
    ''' </summary>
    Private mvarDummyNodeId As Short
    Public MyInsuranceMst As bInsuranceMaster
#End Region
#Region " Properties "
    Public ReadOnly Property Count() As Short
        Get
            Count = mcolSecurityDt.Count   'Set the propert value to the number of accounts in the collection
        End Get
    End Property
    Public Property InsUpdInPool() As Boolean
        Get
            InsUpdInPool = blnInsUpdInPool
        End Get
        Set(ByVal Value As Boolean)
            blnInsUpdInPool = Value
        End Set
    End Property
    Public Property DummyNodeId() As Short
        Get
            DummyNodeId = mvarDummyNodeId
        End Get
        Set(ByVal Value As Short)
            mvarDummyNodeId = Value
        End Set
    End Property
#End Region
#Region " Type Declarations "

#End Region
#Region " PleaseWaitForm Object "

#End Region
#Region " Class Events "
    Public Sub New()
        MyBase.New()
        Try
            ' The collection must exist before Count, Item, Add or RemoveContents run, as each of
            ' them uses it directly.
            mcolSecurityDt = New Collection
            MyInsuranceMst = New bInsuranceMaster
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Sub New", gModuleName)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Which overload of bSecurityDetails.GetList and of FillCollection is used depends only on
    ''' whether blnByCustNo was passed; IsNewCustSecLine is read only when supplied and otherwise
    ''' stays False.
    ''' </summary>
    Public Sub GetRecords(ByVal pAcno_CustNo As Double, ByVal pLimitNo_SecId As Short, ByVal blnForUpdate As Boolean, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing)
        Try
            Dim strList As String = ""
            Dim rsList As DataTable
            Dim oSecurityDet As New bSecurityDetails
            Dim IsNewCustSecDtl As Boolean
            If Not IsNothing(IsNewCustSecLine) Then
                IsNewCustSecDtl = CType(IsNewCustSecLine, Boolean)
            End If
            If blnForUpdate Then
                If IsNothing(blnByCustNo) Then
                    rsList = oSecurityDet.GetList(pAcno_CustNo, pLimitNo_SecId, IsDummy)
                Else
                    rsList = oSecurityDet.GetList(pAcno_CustNo, pLimitNo_SecId, IsDummy, blnByCustNo, IsNewCustSecDtl)
                End If
            Else
                ' Outside update mode the dummy flag passed down is always False, whatever IsDummy
                ' says.
                If IsNothing(blnByCustNo) Then
                    rsList = oSecurityDet.GetList(pAcno_CustNo, pLimitNo_SecId, False)
                Else
                    rsList = oSecurityDet.GetList(pAcno_CustNo, pLimitNo_SecId, False, blnByCustNo, IsNewCustSecDtl)
                End If
            End If
            ' GetList returns Nothing when there are no rows. Each serial number ends with "|".
            If Not rsList Is Nothing Then
                For Each rowList As DataRow In rsList.Rows
                    strList = strList & rowList(0).ToString() & "|"
                Next
            End If
            ' Reset before filling so that a plain read does not make Add write records back.
            blnInsUpdInPool = False
            If IsNothing(blnByCustNo) Then
                FillCollection(strList, pAcno_CustNo, pLimitNo_SecId, blnForUpdate, IsDummy)
            Else
                FillCollection(strList, pAcno_CustNo, pLimitNo_SecId, blnForUpdate, IsDummy, blnByCustNo, IsNewCustSecDtl)
            End If
            oSecurityDet = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", gModuleName)
        End Try
    End Sub
    'Fill all the values in a collection
    Private Sub FillCollection(ByRef strList As String, ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal blnForUpdate As Boolean, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing)
        Try
            Dim i As Short
            Dim lngCount As Short
            Dim Index As Object
            Dim blnResult As Boolean
            Dim IsNewCustSecDtl As Boolean
            If Not IsNothing(IsNewCustSecLine) Then
                IsNewCustSecDtl = CType(IsNewCustSecLine, Boolean)
            End If
            ' The collection is emptied first even when no serial numbers came back, so an empty
            ' result leaves Count at 0.
            RemoveContents()
            If strList = "" Then Exit Sub
            ' Worked example: "3|7|" splits into "3", "7" and an empty last element; UBound is 2,
            ' so the loop covers indexes 0 and 1 and never converts the trailing empty string.
            Index = Split(strList, "|")
            For i = 0 To UBound(Index) - 1
                ' The string converts implicitly to Short; serial numbers of 0 or below are
                ' skipped without creating a record.
                lngCount = Index(i)
                If lngCount > 0 Then
                    NewSecurityDtlInit()
                    '---
                    MyObjSecDtl.DummyNodeId = DummyNodeId
                    If IsNothing(blnByCustNo) Then
                        ' The IIf passes the dummy flag on only in update mode; a read-only load
                        ' always asks for non-dummy data.
                        blnResult = MyObjSecDtl.GetRecord(Acno_CustNo, LimitNo_SecId, lngCount, IIf(blnForUpdate = False, False, IsDummy), blnForUpdate)
                    Else
                        blnResult = MyObjSecDtl.GetRecord(Acno_CustNo, LimitNo_SecId, lngCount, IIf(blnForUpdate = False, False, IsDummy), blnByCustNo)
                    End If
                    ' Records that fail to load are not added, so Count can end up lower than the
                    ' number of serial numbers.
                    If blnResult Then
                        MyObjSecDtl.DummyNodeId = DummyNodeId
                        If blnForUpdate Then
                            If IsDummy = False Then
                                ' For a non-dummy update load the record gets Status 2, and Add
                                ' then calls its InsertUpdateRecord in Insert mode with the dummy
                                ' flag True.
                                MyObjSecDtl.Status = 2
                                blnInsUpdInPool = True
                            End If
                        End If
                        If IsNothing(blnByCustNo) Then
                            Add(DataUpdateEnum.Insert, True)
                        Else
                            Add(DataUpdateEnum.Insert, True, blnByCustNo, IsNewCustSecDtl)
                        End If
                    End If
                End If
            Next
            ' Cleared after the loop so that later direct Add calls write nothing unless the
            ' caller sets InsUpdInPool.
            blnInsUpdInPool = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", gModuleName)
        End Try
    End Sub
    'Delete the collection
    Public Sub RemoveContents()
        Try
            Dim var As Object
            If mcolSecurityDt.Count() > 0 Then
                ' Removes from the last position down to 1; removing upward would shift later
                ' items into positions already passed and skip them.
                For var = mcolSecurityDt.Count() To 1 Step -1
                    Delete(CType(var, Short))
                Next var
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Sub
    'Return the given item

    Public Function Item(ByRef Index As Object) As bSecurityDetails
        Try
            ' An index past Count yields a new blank bSecurityDetails instead of an error; any
            ' other index goes to Collection.Item.
            If Index > mcolSecurityDt.Count() Then
                Item = New bSecurityDetails
                Exit Function
            End If
            Item = mcolSecurityDt.Item(Index)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", gModuleName)
        End Try
    End Function
    'Delete the given item
    Public Function Delete(ByVal Index As Short) As Boolean
        Try
            ' Removes by 1-based position, not by the string key Add used.
            mcolSecurityDt.Remove(CInt(Index))
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)
        End Try
    End Function
    'Add records in the collection
    Public Function Add(ByRef UpdateMode As DataUpdateEnum, ByRef IsDummy As Boolean, Optional ByRef blnCstSecurityLine As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing) As Boolean
        Try
            Dim strKey As Short
            Dim objSecurityDetails As bSecurityDetails
            Dim IsNewCustSecDtl As Boolean
            If Not IsNothing(IsNewCustSecLine) Then
                IsNewCustSecDtl = CType(IsNewCustSecLine, Boolean)
            End If
            'Its used for a key
            strKey = NextFreeKey(mcolSecurityDt)
            objSecurityDetails = MyObjSecDtl
            mcolSecurityDt.Add(objSecurityDetails, CStr(strKey), , )
            ' The record is written only while InsUpdInPool is True; a supplied blnCstSecurityLine
            ' selects the longer InsertUpdateRecord overload together with IsNewCustSecDtl, which
            ' is False when not supplied.
            If blnInsUpdInPool Then
                With objSecurityDetails
                    If Not IsNothing(blnCstSecurityLine) Then
                        .InsertUpdateRecord(UpdateMode, IsDummy, blnCstSecurityLine, IsNewCustSecDtl)
                    Else
                        .InsertUpdateRecord(UpdateMode, IsDummy)
                    End If
                End With
            End If
            ' Clearing the slot means NewSecurityDtlInit must run again before the next Add.
            MyObjSecDtl = Nothing
            objSecurityDetails = Nothing
            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Declared without a return type, it returns Nothing; callers rely only on its effect on
    ''' MyObjSecDtl.
    ''' </summary>
    Public Function NewSecurityDtlInit()
        Try
            MyObjSecDtl = New bSecurityDetails
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

End Class
