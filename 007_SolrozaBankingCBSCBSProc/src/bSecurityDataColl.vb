' Holds a keyed, ordered set of bSecurityData rows for an account limit and writes them back as
' inserts, updates or deletions, with a history copy and linked insurance rows. GetRecords fetches
' a "^"/"|" delimited string. The fill routines parse each row, load it into the shared SecDataObj
' field through GetRecord, and copy it into the collection with Add. InsertUpdateRecord then walks
' the collection by position; in update mode it first copies the stored row into
' bSecurityDataHistory, tagged with CorrId and CorrDate. Afterwards it applies the
' InsuranceMasterUpdateList and InsuranceSlabUpdateList strings set by the caller. Failures are
' rethrown through LANVOVEXError with a method label and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.DataFetcher
Imports Solroza.Banking.CBS.Enums

Public Class bSecurityDataColl
    Inherits BusinessCommon


    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityDataColl"
    ''' <summary>
    ''' 1-based VB Collection of bSecurityData copies, keyed by the string form of the number Add
    ''' picks, while RemoveContents and Delete address it by position.
    ''' </summary>
    Private mcolSecDataColl As Collection
    ''' <summary>
    ''' Staging object: the fill routines load each row into it, and Add copies its fields. It is
    ''' set to Nothing at the end of each fill, so InitSecDataObj must run before Add is called
    ''' directly.
    ''' </summary>
    Public SecDataObj As bSecurityData
    ''' <summary>
    ''' Rows joined by "|" and fields by "^", in the 17-field order read by
    ''' UpdateInsuranceMasterDtl; an empty string means no insurance master write.
    ''' </summary>
    Public InsuranceMasterUpdateList As String
    ''' <summary>
    ''' Same layout with the 14 fields read by UpdateInsuranceSlabDtl; applied only when
    ''' InsuranceMasterUpdateList is also non-empty.
    ''' </summary>
    Public InsuranceSlabUpdateList As String

    ''' <summary>
    ''' Written as CorrectionID on each history row that InsertUpdateRecord creates or updates in
    ''' update mode.
    ''' </summary>
    Private mvarCorrId As Integer
    Private mvarCorrDate As Date
    ''' <summary>
    ''' Stamped on rows written in update mode only; Add does not copy CorrOpr or CorrNode into
    ''' items.
    ''' </summary>
    Public CorrOpr As Integer
    Public CorrNode As Integer

    Public ReadOnly Property Count() As Short
        Get
            Count = mcolSecDataColl.Count
        End Get
    End Property

    Public Property CorrId() As Integer
        Get
            CorrId = mvarCorrId
        End Get
        Set(ByVal value As Integer)
            mvarCorrId = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object but kept in a Date field, so with Option Strict Off the value is converted on
    ''' Set, and a value that is not a date raises there.
    ''' </summary>
    Public Property CorrDate() As Object
        Get
            CorrDate = mvarCorrDate
        End Get
        Set(ByVal value As Object)
            mvarCorrDate = value
        End Set
    End Property
    Public Sub New()

        Try

            mcolSecDataColl = New Collection

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "Sub New", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Removes by position from the last item down, because each removal shifts later items down by
    ''' one. Example with 3 items: Delete(3), Delete(2), Delete(1).
    ''' </summary>
    Public Sub RemoveContents()
        Try
            Dim Index As Short

            If mcolSecDataColl.Count > 0 Then
                For Index = mcolSecDataColl.Count To 1 Step -1
                    Delete(Index)
                Next Index
            End If

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "RemoveContents", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' A pSerialNumber of 0 loads every serial of the account limit; any other value loads only
    ''' that serial, which the rows do not carry and which is handed on to FillCollectionBySerialNo.
    ''' The local SecDataObj here is a different object from the public field the fill routines use.
    ''' </summary>
    Public Sub GetRecords(ByVal pAcNo As Double, ByVal pLimitNumber As Short, Optional ByRef pSerialNumber As Short = 0)
        Try

            Dim SecDataObj As New bSecurityData
            Dim strList As String

            If pSerialNumber = 0 Then
                ' Rows come back as one string with "^" between fields and "|" between rows, which
                ' is how the fill routines split it.
                strList = GetStrings(SecDataObj.GetList(pAcNo, pLimitNumber), "^", "|")
                FillCollection(strList)
            Else
                strList = GetStrings(SecDataObj.GetList_SerialNo(pAcNo, pLimitNumber, pSerialNumber), "^", "|")
                FillCollectionBySerialNo(strList, pSerialNumber)
            End If
            SecDataObj = Nothing

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "GetRecords", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the collection's contents: it empties the collection first, so an empty strList
    ''' leaves it empty. The first five fields of each row are branch code, account, limit, serial
    ''' and field number, parsed with Val so non-numeric text becomes 0. Only rows that GetRecord
    ''' finds in storage are added.
    ''' </summary>
    Private Sub FillCollection(ByRef strList As String)
        Try
            Dim Index As Short

            Dim strRows As Object
            Dim aRecord As Object
            RemoveContents()
            If (strList = "") Then Exit Sub
            strRows = Split(strList, "|")
            InitSecDataObj()
            ' GetStrings leaves no "|" after the last row, so every piece of the split is a row.
            For Index = 0 To UBound(strRows)
                aRecord = Split(strRows(Index), "^")
                With SecDataObj
                    If (.GetRecord(Val(aRecord(0)), Val(aRecord(1)), _
                        Val(aRecord(2)), Val(aRecord(3)), Val(aRecord(4)))) Then
                        Add()
                    End If
                End With
            Next Index
            SecDataObj = Nothing

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "GetRecord", gModuleName)

        End Try
    End Sub
    ''' <summary>
    ''' Works like FillCollection, except each row carries branch, account, limit and field number,
    ''' and every row gets pSerialNumber as its serial.
    ''' </summary>
    Private Sub FillCollectionBySerialNo(ByRef strList As String, ByVal pSerialNumber As Short)
        Try
            Dim Index As Short

            Dim strRows As Object
            Dim aRecord As Object
            RemoveContents()
            If (strList = "") Then Exit Sub
            strRows = Split(strList, "|")
            InitSecDataObj()
            For Index = 0 To UBound(strRows)
                aRecord = Split(strRows(Index), "^")
                With SecDataObj
                    If (.GetRecord(Val(aRecord(0)), Val(aRecord(1)), _
                        Val(aRecord(2)), pSerialNumber, Val(aRecord(3)))) Then
                        Add()
                    End If
                End With
            Next Index
            SecDataObj = Nothing

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "FillCollectionBySerialNo", gModuleName)

        End Try
    End Sub
    ''' <summary>
    ''' An index past Count returns a fresh empty bSecurityData instead of failing; for example,
    ''' index 5 on 3 items. An index of 0 or below still reaches Collection.Item, and its error is
    ''' rethrown. The returned object is the stored one, so changes to it change the collection.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As bSecurityData
        Try

            If Index > mcolSecDataColl.Count Then
                Item = New bSecurityData
                Exit Function
            End If
            Item = mcolSecDataColl.Item(Index)

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "Item", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Index is a 1-based position, not the key given in Add; after a removal, later items move
    ''' down by one. The function returns True or throws.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean
        Try

            mcolSecDataColl.Remove(Index)
            Delete = True

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "Delete", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Walks the collection by position and acts on UpdateMode. Insert writes every item as a new
    ''' row. Update copies the stored row to history before writing the new values. Delete
    ''' re-inserts each item unless bIsDelete is set. Returns True after the insurance lists are
    ''' applied; the Exit Try below returns False instead.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum, Optional ByVal bIsDelete As Boolean = False) As Boolean
        Try

            Dim pUpdateMode As EnumClass.DataUpdateEnum
            Dim pSerialNumber As Short
            Dim SecDataObj As New bSecurityData
            Dim SecDataTable As dSecurityData = New dSecurityData
            Dim LimitAccount As dLimitAccount
            Dim Index As Short

            Dim pHistUpdateMode As EnumClass.DataUpdateEnum
            Dim SecDataHistObj As bSecurityDataHistory

            Dim objLimitAccount As New bLimitAccount
            For Index = 1 To mcolSecDataColl.Count
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    ' This is the item itself, not a copy, so the serial set below also stays on
                    ' the collection's item.
                    SecDataObj = mcolSecDataColl.Item(Index)
                    If Index = 1 Then
                        ' Fetched once, from the first item's account and limit only, so every
                        ' item gets the same serial; for example, a next serial of 4 makes all
                        ' items serial 4.
                        pSerialNumber = SecDataTable.GetNextSerialNumber(SecDataObj.Acno, SecDataObj.LimitNumber)
                        SecDataTable = Nothing
                    End If
                    SecDataObj.SerialNumber = pSerialNumber
                    pUpdateMode = EnumClass.DataUpdateEnum.Insert
                    SecDataObj.SecurityId = mcolSecDataColl.Item(Index).securityId
                    SecDataObj.SecurityType = mcolSecDataColl.Item(Index).SecurityType
                    Call SecDataObj.InsertUpdateRecord(pUpdateMode)
                ElseIf UpdateMode = EnumClass.DataUpdateEnum.Update Then
                    ' Loads the stored row with the item's key into SecDataObj. History is written
                    ' only when that row exists, and SecDataObj then holds the old values the
                    ' history copies.
                    If SecDataObj.GetRecord(mcolSecDataColl.Item(Index).BranchCode, mcolSecDataColl.Item(Index).Acno, mcolSecDataColl.Item(Index).LimitNumber, mcolSecDataColl.Item(Index).SerialNumber, mcolSecDataColl.Item(Index).FieldNumber) Then
                        LimitAccount = New dLimitAccount
                        With LimitAccount
                            Dim tTable As DataTable = .GetRecord(mcolSecDataColl.Item(Index).Acno, mcolSecDataColl.Item(Index).LimitNumber, Nothing)
                            If (tTable.Rows.Count > 0) Then
                                ' An Authorised value of 2 on the limit account stops the whole
                                ' update: Exit Try leaves the loop, rows already written in
                                ' earlier passes stay, no insurance rows are written, and the
                                ' function returns False.
                                If (Val(tTable.Rows(0).Item("Authorised") & "") = 2) Then
                                    Exit Try
                                End If
                            End If
                        End With
                        SecDataHistObj = New bSecurityDataHistory
                        ' Chooses update when a history row for this key already exists, and
                        ' insert otherwise.
                        If (SecDataHistObj.GetRecord(SecDataObj.BranchCode, SecDataObj.Acno, SecDataObj.LimitNumber, SecDataObj.SerialNumber, SecDataObj.FieldNumber)) Then
                            pHistUpdateMode = EnumClass.DataUpdateEnum.Update
                        Else
                            pHistUpdateMode = EnumClass.DataUpdateEnum.Insert
                        End If
                        SecDataHistObj.BranchCode = SecDataObj.BranchCode
                        SecDataHistObj.Acno = SecDataObj.Acno
                        SecDataHistObj.LimitNumber = SecDataObj.LimitNumber
                        SecDataHistObj.SerialNumber = SecDataObj.SerialNumber
                        SecDataHistObj.SecurityBaseCode = SecDataObj.SecurityBaseCode
                        SecDataHistObj.SecurityCode = SecDataObj.SecurityCode
                        SecDataHistObj.FieldNumber = SecDataObj.FieldNumber
                        SecDataHistObj.Caption = SecDataObj.Caption
                        SecDataHistObj.ValueV = SecDataObj.ValueV
                        SecDataHistObj.ValueN = SecDataObj.ValueN
                        SecDataHistObj.ValueD = SecDataObj.ValueD
                        SecDataHistObj.Status = SecDataObj.Status
                        SecDataHistObj.SecurityId = SecDataObj.SecurityId
                        SecDataHistObj.SecurityType = SecDataObj.SecurityType
                        SecDataHistObj.CorrectionID = CorrId
                        SecDataHistObj.CorrDate = CorrDate
                        SecDataHistObj.InsertUpdateRecord(pHistUpdateMode)
                        SecDataHistObj = Nothing
                    End If

                    ' first record for update security master detail is stroed in History table
                    pUpdateMode = EnumClass.DataUpdateEnum.Update
                    ' Only these three values come from the item; the other fields keep what
                    ' GetRecord loaded.
                    SecDataObj.ValueD = mcolSecDataColl.Item(Index).ValueD
                    SecDataObj.ValueN = mcolSecDataColl.Item(Index).ValueN
                    SecDataObj.ValueV = mcolSecDataColl.Item(Index).ValueV

                    'Field number 99 is the Limit Amount So release the Limit used Amount
                    If bIsDelete Then
                        ' Field 99 carries the limit amount in ValueN, and deleting it releases
                        ' that amount. Base code 6 also cancels the lien on the limit account, and
                        ' every base code lowers the security master's used amount.
                        If SecDataObj.FieldNumber = 99 Then
                            If SecDataObj.SecurityBaseCode = 6 Then
                                'When the Security is deleted then reduce the lienamount from limitaccount table 
                                objLimitAccount.MarkLienForCancellation(SecDataObj.Acno, SecDataObj.SerialNumber, SecDataObj.ValueN, False)
                            End If
                            UpdateSecurityMaster(SecDataObj.SecurityId, SecDataObj.ValueN)
                        End If
                        ' Status 9 marks every row of the deleted security, not only field 99; the
                        ' row is updated, not removed.
                        SecDataObj.Status = 9
                    End If
                    SecDataObj.SecurityId = mcolSecDataColl.Item(Index).securityId
                    SecDataObj.SecurityType = mcolSecDataColl.Item(Index).SecurityType
                    SecDataObj.CorrOpr = CorrOpr
                    SecDataObj.CorrNode = CorrNode
                    Call SecDataObj.InsertUpdateRecord(pUpdateMode)
                ElseIf UpdateMode = EnumClass.DataUpdateEnum.Delete Then
                    ' When bIsDelete is set, Delete mode writes nothing for the items.
                    If (bIsDelete = False) Then
                        pUpdateMode = EnumClass.DataUpdateEnum.Insert
                        SecDataObj = mcolSecDataColl.Item(Index)
                        SecDataObj.SecurityId = mcolSecDataColl.Item(Index).securityId
                        SecDataObj.SecurityType = mcolSecDataColl.Item(Index).SecurityType
                        Call SecDataObj.InsertUpdateRecord(pUpdateMode)
                    End If
                End If
            Next Index

            If (InsuranceMasterUpdateList <> "") Then
                UpdateInsuranceMasterDtl(UpdateMode)

                ' Nested, so slab rows are written only when master rows are too.
                If (InsuranceSlabUpdateList <> "") Then
                    UpdateInsuranceSlabDtl(UpdateMode)
                End If
            End If
            InsertUpdateRecord = True

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "InsertUpdateRecord", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Copies the staging SecDataObj into a new object, so the next GetRecord into SecDataObj does
    ''' not alter items already added.
    ''' </summary>
    Public Function Add() As Boolean
        Try

            Dim lIndex As Short
            Dim objSecData As bSecurityData

            objSecData = New bSecurityData
            ' The key is the position at insertion time, or the next number no item holds.
            lIndex = NextFreeKey(mcolSecDataColl)

            With objSecData
                .Acno = SecDataObj.Acno
                .BranchCode = SecDataObj.BranchCode
                .LimitNumber = SecDataObj.LimitNumber
                .SerialNumber = SecDataObj.SerialNumber
                .SecurityBaseCode = SecDataObj.SecurityBaseCode
                .SecurityCode = SecDataObj.SecurityCode
                .LimitNumber = SecDataObj.LimitNumber
                .FieldNumber = SecDataObj.FieldNumber
                .Caption = SecDataObj.Caption
                .ValueD = SecDataObj.ValueD
                .ValueN = SecDataObj.ValueN
                .ValueV = SecDataObj.ValueV
                .Status = SecDataObj.Status
                .SecurityId = SecDataObj.SecurityId
                .SecurityType = SecDataObj.SecurityType
            End With
            mcolSecDataColl.Add(objSecData, CStr(lIndex))
            Add = True

        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "Add", gModuleName)

        End Try
    End Function
    ''' <summary>
    ''' Must run before Add whenever SecDataObj has been cleared, as it is at the end of each fill.
    ''' </summary>
    Public Sub InitSecDataObj()
        Try
            SecDataObj = New bSecurityData
        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "GetRecord", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Rows are read up to UBound - 1, so each row must end with "|"; any text after the last
    ''' separator is not read. Each row is looked up by account, limit, security code and security
    ''' serial (fields 1 to 4) to choose between update and insert.
    ''' </summary>
    Private Function UpdateInsuranceMasterDtl(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim bInsuranceDetails As New bInsuranceDetails
            Dim bIsUpdate As Boolean
            Dim index As Short
            Dim aRecord As Object
            Dim arrFields As Object
            arrFields = Split(InsuranceMasterUpdateList, "|")
            For index = 0 To UBound(arrFields) - 1
                aRecord = Split(arrFields(index), "^")
                bIsUpdate = False
                With bInsuranceDetails
                    If (.GetRecord(Val(aRecord(1)), Val(aRecord(2)), Val(aRecord(3)), Val(aRecord(4)))) Then
                        bIsUpdate = True
                    End If
                    ' Each field listed here is reassigned from the row, so values left over from
                    ' an earlier row or a failed lookup are overwritten.
                    .BranchCode = aRecord(0)
                    .Acno = aRecord(1)
                    .LimitNumber = aRecord(2)
                    .SecurityCode = aRecord(3)
                    .SecuritySrNo = aRecord(4)
                    .PolicyNo = aRecord(5)
                    .InsCompCode = aRecord(6)
                    .AgentCode = aRecord(7)
                    .InsuranceDate = aRecord(8)
                    .RenewalDate = aRecord(9)
                    .InsuranceAmount = Val(aRecord(10))
                    .Operator_Renamed = Val(aRecord(11))
                    .Status = Val(aRecord(12))
                    .InsuranceBy = Val(aRecord(13))
                    .OldSrNo = Val(aRecord(14))
                    .OldPolicyNo = aRecord(15)
                    .InsPremiumAmount = aRecord(16)
                    If bIsUpdate Then
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    Else
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                        ' A new policy that replaces an older one marks the older row with status
                        ' 9. For example, inserting serial 3 with OldSrNo 2 reloads serial 2 and
                        ' updates it with status 9.
                        If (.OldSrNo > 0) Then
                            If bInsuranceDetails.GetRecord(Val(aRecord(1)), Val(aRecord(2)), Val(aRecord(3)), .OldSrNo) Then
                                bInsuranceDetails.Status = 9
                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            End If
                        End If
                    End If
                End With
            Next
            UpdateInsuranceMasterDtl = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "UpdateInsuranceMasterDtl", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same row rules as the master list, with 14 fields. The key is account, limit,
    ''' security code, security serial and SerialNo (fields 1 to 5), which chooses between update
    ''' and insert.
    ''' </summary>
    Private Function UpdateInsuranceSlabDtl(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim bInsuranceSlabDetails As New bInsuranceSlabDetails
            Dim bIsUpdate As Boolean
            Dim index As Short
            Dim aRecord As Object
            Dim arrFields As Object
            arrFields = Split(InsuranceSlabUpdateList, "|")
            For index = 0 To UBound(arrFields) - 1
                aRecord = Split(arrFields(index), "^")
                bIsUpdate = False
                With bInsuranceSlabDetails
                    If (.GetRecord(Val(aRecord(1)), Val(aRecord(2)), Val(aRecord(3)), Val(aRecord(4)), Val(aRecord(5)))) Then
                        bIsUpdate = True
                    End If
                    .BranchCode = aRecord(0)
                    .Acno = aRecord(1)
                    .LimitNumber = aRecord(2)
                    .SecurityCode = aRecord(3)
                    .SecuritySrNo = aRecord(4)
                    .SerialNo = aRecord(5)
                    .RiskFactor = Val(aRecord(6))
                    .SlabAmount = Val(aRecord(7))
                    .Add1 = aRecord(8)
                    .Add2 = aRecord(9)
                    .City = aRecord(10)
                    .Remarks = aRecord(11)
                    .Operator_Renamed = Val(aRecord(12))
                    .Status = Val(aRecord(13))
                    If bIsUpdate Then
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    Else
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                End With
            Next
            UpdateInsuranceSlabDtl = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lowers the master's used amount by pSecurityAmt and floors it at 0; for example, used 5000
    ''' minus 7000 gives 0 rather than -2000. An unknown security id writes nothing and still
    ''' returns True.
    ''' </summary>
    Private Function UpdateSecurityMaster(ByVal pSecurityId As Integer, ByVal pSecurityAmt As Decimal) As Boolean

        Dim bSecurityMaster As bSecurityMaster
        Try
            UpdateSecurityMaster = True
            bSecurityMaster = New bSecurityMaster
            If (bSecurityMaster.GetRecordBySecurityID(pSecurityId)) Then
                bSecurityMaster.UsedAmount = bSecurityMaster.UsedAmount - pSecurityAmt
                If (bSecurityMaster.UsedAmount < 0) Then
                    bSecurityMaster.UsedAmount = 0
                End If
                bSecurityMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If
            Exit Function
        Catch errObj As Exception
            Throw LANVOVEXError(errObj, "UpdateSecurityMaster", gModuleName)
        Finally
            bSecurityMaster = Nothing
        End Try
    End Function
End Class
