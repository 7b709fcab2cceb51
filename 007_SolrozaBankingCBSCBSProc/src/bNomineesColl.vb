' Holds the nominee rows of one account in memory, loads them from a delimited string and writes
' edits back. GetRecords keeps the account number and serial number in public fields, gets the
' stored rows through bNominees.GetList, and FillCollection turns each "|"-separated row of
' "^"-separated fields into an item via Add. Callers then edit, add or delete items. Save reloads
' the stored rows for the same account and serial number, updates existing items that differ from
' the stored row at the same position, and inserts the rest. When RecordChanges is set, Save also
' writes change history under one batch number. Errors in the methods with Try blocks are rethrown
' wrapped by LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums

Public Class bNomineesColl
    Inherits BusinessCommon
    Implements System.Collections.IEnumerable
    Implements System.IDisposable
    ''' <summary>
    ''' Set by the first Dispose call, so later calls skip clearing the collection again.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Module name handed to LANVOVEXError together with each method name, so a wrapped error shows
    ''' which method raised it.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bNomineesColl"
    'local variable to hold collection
    Private mcolNominees As New Collection
    'local variables to hold property values
    Public dblAcNo As Double ' Acno
    Public intSrNo As Short
    ''' <summary>
    ''' Passed as the user of every change-history row Save writes; nothing in this class assigns
    ''' it.
    ''' </summary>
    Public lngUserID As Integer
    Public strError As String
    ''' <summary>
    ''' When True, Save takes a ChangeHistoryBatchID number and writes history rows; when False it
    ''' only updates and inserts.
    ''' </summary>
    Public RecordChanges As Boolean
    ''' <summary>
    ''' Narrows the Collection's Integer count to Short, so with Option Strict Off a count above
    ''' 32767 would raise an overflow on read.
    ''' </summary>
    Public ReadOnly Property Count() As Short
        Get
            Count = mcolNominees.Count
        End Get
    End Property
    ''' <summary>
    ''' An index above Count returns a new empty bNominees instead of raising. Save relies on this
    ''' when there are fewer stored rows than edited items, so the comparison runs against default
    ''' values instead of failing. An index below 1 still reaches the Collection and raises.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As bNominees
        Try
            If Index > mcolNominees.Count Then
                Item = New bNominees
            Else
                Item = mcolNominees.Item(Index)
            End If
            Exit Function
        Catch e As Exception
            Throw LANVOVEXError(e, "Item", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Index is a 1-based position, and later items move down one place, so positions a caller
    ''' holds shift after a delete. An out-of-range position raises and is rethrown wrapped.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean
        Try
            mcolNominees.Remove(Index)
            Delete = True
            Exit Function
        Catch e As Exception
            Throw LANVOVEXError(e, "Delete", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Builds a bNominees from the arguments and stores it under a new string key. Returns True;
    ''' any failure, such as a key already in use, is rethrown wrapped.
    ''' </summary>
    Public Function Add(ByVal pAuto As Integer, ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pName As String, _
        ByVal pRelation As String, ByVal pBirthDate As Object, ByVal pNumber As Integer, _
        ByVal pStatus As Short, ByVal pRelationCode As Short, _
              Optional ByRef pDepositNumber As Integer = Nothing, _
                       Optional ByVal pPercentage As Decimal = 0, _
            Optional ByVal pNomineeCustNo As Integer = 0, _
             Optional ByVal pAddress1 As String = "", _
              Optional ByVal pPhoneNo As String = "", _
             Optional ByVal pAuthoPerson As String = "", _
                Optional ByVal pAuthoPersonRelation As Short = 0) As Boolean

        Dim strNewKey As Short
        Dim pNominees As bNominees

        Try
            ' The key is Count + 1 when the item is added, e.g. "4" when three items exist, or the
            ' next number no item holds.
            strNewKey = NextFreeKey(mcolNominees) 'get the new Key
            pNominees = New bNominees
            With pNominees
                .Auto_Renamed = pAuto
                .BranchCode = pBranchCode
                .Acno = pAcNo
                .Name = pName
                .Relation = pRelation
                .RelationCode = pRelationCode
                ' The raw birth date goes through FormatDateForDB before it is stored; Save later
                ' compares BirthDate by its ToString text.
                .BirthDate = FormatDateForDB(pBirthDate)
                .Number = Val(pNumber)
                .Status = pStatus
                .Percentage = pPercentage
                .NomineeCustNo = pNomineeCustNo
                If IsNothing(pDepositNumber) Then
                    .DepositNumber = 0
                Else
                    .DepositNumber = pDepositNumber
                End If
                .Address1 = pAddress1
                .PhoneNo = pPhoneNo
                .AuthoPerson = pAuthoPerson
                .AuthoPersonRelation = pAuthoPersonRelation
                ' Passing the key as text makes it a string key; Item and Delete still reach items
                ' by position.
                mcolNominees.Add(pNominees, CStr(strNewKey), , )
            End With
            Add = True

        Catch e As Exception
            Throw LANVOVEXError(e, "ADD", g_modName)
        Finally
            pNominees = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the same enumerator as GetEnumerator, typed as Object, for callers that ask for it
    ''' by this name.
    ''' </summary>
    Public Function NewEnum() As Object
        NewEnum = mcolNominees.GetEnumerator
    End Function
    ''' <summary>
    ''' Lets For Each walk the items in the order they were added.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mcolNominees.GetEnumerator
    End Function
    ''' <summary>
    ''' Replaces the whole collection with the stored rows for pAcNo and the serial number; a
    ''' missing SerialNumber counts as 0. Keeping both values in dblAcNo and intSrNo lets Save
    ''' reload exactly these rows.
    ''' </summary>
    Public Sub GetRecords(ByVal pAcNo As Double, Optional ByRef SerialNumber As Object = Nothing)

        Dim oNominees As bNominees
        Dim strList As String
        Dim pSerialNumber As Short

        Try
            If IsNothing(SerialNumber) Then pSerialNumber = 0 Else pSerialNumber = SerialNumber

            dblAcNo = pAcNo
            intSrNo = IIf(IsNothing(SerialNumber), 0, SerialNumber)  ' This SerialNumber represents the count of the object being hydrated

            oNominees = New bNominees
            ' GetStrings turns the list from GetList into one string, with "^" between fields and
            ' "|" between rows, the format FillCollection splits.
            strList = GetStrings(oNominees.GetList(pAcNo, pSerialNumber), "^", "|")
            FillCollection(strList)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetRecords", g_modName)
        Finally
            oNominees = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Clears the collection first, so an empty string leaves it empty rather than keeping old
    ''' items. Each row becomes one item via Add in string order, and Save later pairs items with
    ''' stored rows in that order.
    ''' </summary>
    Private Sub FillCollection(ByRef strList As String)
        Dim strLines, vLines, vElements As Object
        Dim intI As Short
        Dim bAns As Boolean
        Try
            RemoveContents()
            If strList = "" Then Exit Sub
            vLines = Split(strList, "|")
            For intI = 0 To UBound(vLines)
                vElements = Split(vLines(intI), "^")
                ' Each record needs at least 17 "^"-separated fields, or the indexing raises.
                ' Field 11 is never read. Val turns a non-numeric field into 0; the phone
                ' number (field 14) is kept as text.
                bAns = Add(vElements(0), Val(vElements(1)), Val(vElements(2)), vElements(3), vElements(4), vElements(5), vElements(6), Val(vElements(7)), Val(vElements(8)), Val(vElements(9)), Val(vElements(10)), Val(vElements(12)), vElements(13), vElements(14), vElements(15), Val(vElements(16)))
            Next
        Catch e As Exception
            Throw LANVOVEXError(e, "FillCollection", g_modName)
        Finally
            vLines = Nothing
            vElements = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Deletes from the last position down to 1 because each removal shifts the later items.
    ''' Counting up with three items would remove position 1, then 2, then fail on 3 once only one
    ''' item is left.
    ''' </summary>
    Public Sub RemoveContents()
        Dim lngIdx As Object
        Try
            If mcolNominees.Count > 0 Then
                For lngIdx = mcolNominees.Count To 1 Step -1
                    Delete(lngIdx)
                Next
            End If
        Catch e As Exception
            Throw LANVOVEXError(e, "RemoveContents", g_modName)
        Finally
            lngIdx = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' An item with a nonzero Auto_Renamed is compared with the stored row at the same position and
    ''' rewritten with an Update only if it differs. An item with Auto_Renamed 0 gets a fresh
    ''' NomineeNo running number and is inserted. Returns True when the loop finishes; any failure
    ''' is rethrown wrapped.
    ''' </summary>
    Public Function Save(ByRef intAddEdit As EnumClass.AcAddEditEnum) As Boolean
        Dim oNominees As bNominees
        Dim oChngHst As bChangeHistory
        Dim oNomineesColl As bNomineesColl
        Dim oRunningNumbers As bRunningNumbers
        Dim lngChangeNo As Integer
        Dim lngCnt As Object
        Dim lngWorkingDate As Object

        Try
            oNominees = New bNominees
            oChngHst = New bChangeHistory
            oRunningNumbers = New bRunningNumbers
            oNomineesColl = New bNomineesColl
            ' The reload uses dblAcNo and intSrNo, so these must match the rows this collection
            ' was filled from; this fresh copy is the "old" side of every comparison and history
            ' entry.
            oNomineesColl.GetRecords(dblAcNo, intSrNo)
            If RecordChanges Then
                ' One batch number is taken per Save call and shared by every history row it
                ' writes.
                lngChangeNo = oRunningNumbers.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            With mcolNominees
                For lngCnt = 1 To .Count
                    ' The working date is fetched for each item by its own branch and stamped on
                    ' that item's history rows.
                    lngWorkingDate = FetchWorkingDate(.Item(lngCnt).BranchCode)
                    If .Item(lngCnt).Auto_Renamed <> 0 Then
                        oNominees.GetRecord(.Item(lngCnt).BranchCode, .Item(lngCnt).Auto_Renamed)
                        ' Existing rows are matched to the reloaded stored rows by position, not
                        ' by Auto_Renamed, so this collection must keep the order that GetRecords
                        ' produced. Name, Relation, BirthDate, Status, Percentage, Address1,
                        ' PhoneNo, NomineeCustNo and AuthoPerson decide whether a row is rewritten.
                        If Not (.Item(lngCnt).Name.ToString = oNomineesColl.Item(lngCnt).Name And .Item(lngCnt).Relation.ToString = oNomineesColl.Item(lngCnt).Relation And .Item(lngCnt).BirthDate.ToString = oNomineesColl.Item(lngCnt).BirthDate.ToString) Or .Item(lngCnt).Status <> oNomineesColl.Item(lngCnt).Status Or .Item(lngCnt).Percentage <> oNomineesColl.Item(lngCnt).Percentage Or .Item(lngCnt).Address1 <> oNomineesColl.Item(lngCnt).Address1 Or .Item(lngCnt).PhoneNo <> oNomineesColl.Item(lngCnt).PhoneNo Or .Item(lngCnt).NomineeCustNo <> oNomineesColl.Item(lngCnt).NomineeCustNo Or .Item(lngCnt).AuthoPerson <> oNomineesColl.Item(lngCnt).AuthoPerson Then
                            oNominees.Auto_Renamed = .Item(lngCnt).Auto_Renamed
                            oNominees.BranchCode = .Item(lngCnt).BranchCode
                            oNominees.Acno = .Item(lngCnt).Acno
                            oNominees.DepositNumber = .Item(lngCnt).DepositNumber
                            oNominees.Name = .Item(lngCnt).Name
                            oNominees.Relation = .Item(lngCnt).Relation
                            oNominees.RelationCode = .Item(lngCnt).RelationCode

                            oNominees.BirthDate = .Item(lngCnt).BirthDate
                            oNominees.Status = .Item(lngCnt).Status
                            oNominees.Percentage = .Item(lngCnt).Percentage
                            oNominees.NomineeCustNo = .Item(lngCnt).NomineeCustNo
                            oNominees.Address1 = .Item(lngCnt).Address1
                            oNominees.PhoneNo = .Item(lngCnt).PhoneNo
                            oNominees.AuthoPerson = .Item(lngCnt).AuthoPerson
                            oNominees.AuthoPersonRelation = .Item(lngCnt).AuthoPersonRelation
                            ' After the update, history rows are written only for Name, Relation,
                            ' BirthDate, Status, Percentage, Address1 and PhoneNo. A change in
                            ' NomineeCustNo or AuthoPerson alone rewrites the row with no history
                            ' entry.
                            oNominees.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            If RecordChanges Then
                                If .Item(lngCnt).Name.ToString <> oNomineesColl.Item(lngCnt).Name Then
                                    ' Each history row carries the table and field name, the old
                                    ' value and its description, the new value and its
                                    ' description, the account, deposit number, working date, user
                                    ' and the row's Auto_Renamed.
                                    oChngHst.AddChanges(.Item(lngCnt).BranchCode, lngChangeNo, "Nominees", "Name", oNomineesColl.Item(lngCnt).Name, "Old Name : " & oNomineesColl.Item(lngCnt).Name, .Item(lngCnt).Name.ToString, "New Name : " & .Item(lngCnt).Name.ToString, .Item(lngCnt).Acno, .Item(lngCnt).DepositNumber, lngWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, oNominees.Auto_Renamed, 0, EnumClass.AccountOpeningProcessEnum.AcMembers, Nothing)

                                End If
                                If .Item(lngCnt).Relation.ToString <> oNomineesColl.Item(lngCnt).Relation Then
                                    oChngHst.AddChanges(.Item(lngCnt).BranchCode, lngChangeNo, "Nominees", "Relation", oNomineesColl.Item(lngCnt).Relation, "Old Relation : " & oNomineesColl.Item(lngCnt).Relation, .Item(lngCnt).Relation, "New Relation : " & .Item(lngCnt).Relation.ToString, .Item(lngCnt).Acno, .Item(lngCnt).DepositNumber, lngWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, oNominees.Auto_Renamed, 0, EnumClass.AccountOpeningProcessEnum.AcMembers, Nothing)

                                End If

                                If .Item(lngCnt).BirthDate.ToString <> oNomineesColl.Item(lngCnt).BirthDate.ToString Then
                                    oChngHst.AddChanges(.Item(lngCnt).BranchCode, lngChangeNo, "Nominees", "BirthDate", oNomineesColl.Item(lngCnt).BirthDate.ToString, "Old Birth Date : " & oNomineesColl.Item(lngCnt).BirthDate.ToString, .Item(lngCnt).BirthDate.ToString, "New Birth Date : " & .Item(lngCnt).BirthDate.ToString, .Item(lngCnt).Acno, .Item(lngCnt).DepositNumber, lngWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, oNominees.Auto_Renamed, 0, EnumClass.AccountOpeningProcessEnum.AcMembers, Nothing)

                                End If

                                If .Item(lngCnt).Status <> oNomineesColl.Item(lngCnt).Status Then
                                    ' The descriptions carry the actual old and new status values.
                                    oChngHst.AddChanges(.Item(lngCnt).BranchCode, lngChangeNo, "Nominees", "Status", CStr(oNomineesColl.Item(lngCnt).Status), "Old Status : " & CStr(oNomineesColl.Item(lngCnt).Status), .Item(lngCnt).Status, "New Status : " & CStr(.Item(lngCnt).Status), .Item(lngCnt).Acno, .Item(lngCnt).DepositNumber, lngWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, oNominees.Auto_Renamed, 0, EnumClass.AccountOpeningProcessEnum.AcMembers, Nothing)
                                End If

                                If .Item(lngCnt).Percentage <> oNomineesColl.Item(lngCnt).Percentage Then
                                    oChngHst.AddChanges(.Item(lngCnt).BranchCode, lngChangeNo, "Nominees", "Percentage", CStr(oNomineesColl.Item(lngCnt).Percentage), "Old Percentage : " & CStr(oNomineesColl.Item(lngCnt).Percentage), CStr(.Item(lngCnt).Percentage), "New Percentage : " & CStr(.Item(lngCnt).Percentage), .Item(lngCnt).Acno, .Item(lngCnt).DepositNumber, lngWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, oNominees.Auto_Renamed, 0, EnumClass.AccountOpeningProcessEnum.AcMembers, Nothing)
                                End If

                                ' Address1 and PhoneNo are audited when they differ from the
                                ' stored row.
                                If .Item(lngCnt).Address1 <> oNomineesColl.Item(lngCnt).Address1 Then
                                    oChngHst.AddChanges(.Item(lngCnt).BranchCode, lngChangeNo, "Nominees", "Address1", oNomineesColl.Item(lngCnt).Address1, "Old Address1 " & oNomineesColl.Item(lngCnt).Address1, .Item(lngCnt).Address1, CStr("New Address1 " & .Item(lngCnt).Address1), .Item(lngCnt).Acno, .Item(lngCnt).DepositNumber, lngWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, oNominees.Auto_Renamed, 0, EnumClass.AccountOpeningProcessEnum.AcMembers, Nothing)
                                End If

                                If .Item(lngCnt).PhoneNo <> oNomineesColl.Item(lngCnt).PhoneNo Then
                                    oChngHst.AddChanges(.Item(lngCnt).BranchCode, lngChangeNo, "Nominees", "PhoneNo", oNomineesColl.Item(lngCnt).PhoneNo, "Old PhoneNo " & oNomineesColl.Item(lngCnt).PhoneNo, .Item(lngCnt).PhoneNo, CStr("New PhoneNo " & .Item(lngCnt).PhoneNo), .Item(lngCnt).Acno, .Item(lngCnt).DepositNumber, lngWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, oNominees.Auto_Renamed, 0, EnumClass.AccountOpeningProcessEnum.AcMembers, Nothing)
                                End If

                            End If
                        End If
                    Else
                        ' Auto_Renamed 0 marks an item not yet stored. Number is drawn from the
                        ' NomineeNo running number below rather than taken from the item.
                        oNominees.BranchCode = .Item(lngCnt).BranchCode
                        oNominees.Acno = .Item(lngCnt).Acno
                        oNominees.DepositNumber = .Item(lngCnt).DepositNumber
                        oNominees.Name = .Item(lngCnt).Name.ToString
                        oNominees.Relation = .Item(lngCnt).Relation.ToString
                        oNominees.RelationCode = .Item(lngCnt).RelationCode.ToString
                        ' BirthDate goes through FormatDateForDB again here, while the update
                        ' branch copies it unchanged.
                        oNominees.BirthDate = FormatDateForDB(.Item(lngCnt).BirthDate)
                        oNominees.Number = oRunningNumbers.NextNumber(EnumClass.RunningNumbersEnum.NomineeNo)
                        oNominees.Status = .Item(lngCnt).Status
                        oNominees.Percentage = .Item(lngCnt).Percentage
                        oNominees.NomineeCustNo = .Item(lngCnt).NomineeCustNo
                        oNominees.Address1 = .Item(lngCnt).Address1
                        oNominees.PhoneNo = .Item(lngCnt).PhoneNo
                        oNominees.AuthoPerson = .Item(lngCnt).AuthoPerson
                        oNominees.AuthoPersonRelation = .Item(lngCnt).AuthoPersonRelation
                        oNominees.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        If RecordChanges Then
                            ' A new row is logged as one history entry under field "Status", with
                            ' "New Record" as the old value and as the old description. The new
                            ' value joins name, relation and birth date with ";": name A and
                            ' relation B give "A;B;" followed by the birth date text.
                            oChngHst.AddChanges(.Item(lngCnt).BranchCode, lngChangeNo, "Nominees", "Status", "New Record", "New Record", CStr(.Item(lngCnt).Name.ToString & ";" & .Item(lngCnt).Relation.ToString & ";" & .Item(lngCnt).BirthDate.ToString), CStr(.Item(lngCnt).Name.ToString & ";" & .Item(lngCnt).Relation.ToString & ";" & .Item(lngCnt).BirthDate.ToString), .Item(lngCnt).Acno, .Item(lngCnt).DepositNumber, lngWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, oNominees.Auto_Renamed, 0, EnumClass.AccountOpeningProcessEnum.AcMembers, Nothing)
                        End If
                    End If
                Next
            End With
            Save = True

        Catch e As Exception
            Throw LANVOVEXError(e, "Save", g_modName)
        Finally
            lngCnt = Nothing
            oNominees = Nothing
            oNomineesColl = Nothing
            oChngHst = Nothing

            oRunningNumbers = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Clears the items and suppresses finalization; a second call does nothing because of the
    ''' disposed flag.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposing argument is not read; clearing happens whenever the flag is still False.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            disposed = True
            RemoveContents()
        End If
    End Sub
End Class
