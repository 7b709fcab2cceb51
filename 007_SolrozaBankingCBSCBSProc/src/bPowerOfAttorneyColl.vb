' Keeps the power-of-attorney entries of one account in memory and writes them back. GetRecords
' reads the stored rows as a string with "^" between fields and "|" between records.
' FillCollection clears the collection and rebuilds it through Add, one bPowerOfAttorney per
' record. Save walks the entries in position order. Entries with an AutoID are compared with their
' stored rows, which AlignStored reads, and are updated when one of six fields differs; entries
' without an AutoID are inserted. When RecordChanges is set, each change also goes to change
' history under one batch number per save.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bPowerOfAttorneyColl
    Inherits BusinessCommon
    Implements IEnumerable
    Implements IDisposable

    Private disposed As Boolean = False

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPowerOfAttorneyColl"

    'local variable to hold collection
    Dim mcolPowerOfAttorney As New Collection
    ''' <summary>
    ''' GetRecords sets this account number. Save uses it only to find the stored rows to delete
    ''' when mIsDelExisting is True, so it must be set before such a save.
    ''' </summary>
    Public dblAcNo As Double
    ''' <summary>
    ''' Save passes this as the user on every change-history entry it writes.
    ''' </summary>
    Public lngUserID As Integer
    Public strError As String
    ''' <summary>
    ''' When True, Save draws a change-history batch number and records every change it writes. Save
    ''' resets it to False after finishing without error.
    ''' </summary>
    Public RecordChanges As Boolean

    Public ReadOnly Property Count() As Short
        Get
            ' The collection's Integer count narrows to Short here, so more than 32767 entries
            ' would raise an overflow.
            Count = mcolPowerOfAttorney.Count
        End Get
    End Property

    ''' <summary>
    ''' An index past the end returns a blank bPowerOfAttorney instead of raising an error.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As bPowerOfAttorney
        'used when referencing an element in the collection
        If Index > mcolPowerOfAttorney.Count Then
            Item = New bPowerOfAttorney
        Else
            ' Within range, the number is a 1-based position. Zero or a negative index falls
            ' through to the collection, which raises an error.
            Item = mcolPowerOfAttorney.Item(Index)
        End If
    End Function

    Public Function Delete(ByVal Index As Short) As Boolean
        'used when deleting an element from the collection
        mcolPowerOfAttorney.Remove(Index)
        ' Always reports True. An index that does not exist makes Collection.Remove raise instead,
        ' so the result tells the caller nothing.
        Delete = True
    End Function

    ''' <summary>
    ''' Builds one entry from loose values and appends it at the end. Limit goes through Val, so
    ''' text that does not start with a number becomes 0 rather than an error. Any failure is
    ''' rethrown as built by LANVOVEXError with the method and module names.
    ''' </summary>
    Public Function Add(ByVal pAuto As Object, ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pName As Object, ByVal pLimit As Object,
                        ByVal pDesignation As Object, ByVal pExpiryDate As Object, ByVal pStatus As Short, ByVal pEffectiveDate As Object) As Boolean
        'create a new object
        Dim objNewMember As bPowerOfAttorney
        Dim intCount As Short
        Try

            objNewMember = New bPowerOfAttorney

            'set the properties passed into the method
            intCount = NextFreeKey(mcolPowerOfAttorney)
            With objNewMember
                ' An AutoID of 0 marks an entry that Save will insert rather than update.
                .AutoID = pAuto
                .BranchCode = pBranchCode
                .Acno = pAcNo
                .Name = pName
                .Limit = Val(pLimit)
                .Designation = pDesignation
                .ExpiryDate = pExpiryDate
                .Status = pStatus
                .EffectiveDate = pEffectiveDate
            End With
            ' The key is the 1-based position as a string at the time the entry is added, for
            ' example "3" for the third entry, or the next number no entry holds.
            mcolPowerOfAttorney.Add(objNewMember, CStr(intCount))
            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the same enumerator as GetEnumerator, for callers that ask for it by this name.
    ''' </summary>
    Public Function NewEnum() As Object

        NewEnum = mcolPowerOfAttorney.GetEnumerator
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' gets the enumerator from the collection class
        GetEnumerator = mcolPowerOfAttorney.GetEnumerator()
    End Function

    Public Sub GetRecords(ByRef pAcNo As Double)
        'this function is called by the GUI to select all of the
        'power of attorney records of the account. It stores these records
        'in the collection

        Dim objPowerOfAttorney As bPowerOfAttorney
        Try
            objPowerOfAttorney = New bPowerOfAttorney
            ' Recording the account here lets a later Save with mIsDelExisting find which stored
            ' rows to delete.
            dblAcNo = pAcNo
            ' GetList's rows are joined by GetStrings with "^" between fields and "|" between
            ' records, then parsed by FillCollection, which replaces any entries already held.
            FillCollection(GetStrings(objPowerOfAttorney.GetList(pAcNo), "^", "|"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        Finally
            objPowerOfAttorney = Nothing
        End Try
    End Sub

    Private Sub FillCollection(ByRef strList As String)
        'this subroutine takes the string that contains the data that
        'has been read from the dbase and populates the collection with it
        Dim intCenturns As Short
        Dim arrCenturns As Object
        Dim curVals As Object
        Dim blnSuccess As Boolean
        Dim strVals As String

        Try
            ' Clearing first makes a reload replace the entries instead of appending to them. An
            ' empty list therefore leaves the collection empty.
            RemoveContents()

            If strList = "" Then Exit Sub

            arrCenturns = Split(strList, "|")

            ' GetStrings leaves no "|" after the last record, so every element is a record.
            For intCenturns = 0 To UBound(arrCenturns)
                curVals = Split(arrCenturns(intCenturns), "^")
                ' Fields are taken by position: 0 name, 1 AutoID, 2 branch code, 3 account number,
                ' 4 limit, 5 designation, 6 expiry date, 7 status, 8 effective date. For example,
                ' "X^5^2^1001^500^..." becomes Add(5, 2, 1001, "X", 500, ...). A record with fewer
                ' than nine fields raises an index error, and CDbl raises on a non-numeric account
                ' number, while Val turns other bad numbers into 0.
                blnSuccess = Add(Val(curVals(1)), CInt(Val(curVals(2))), CDbl(curVals(3)), curVals(0), Val(curVals(4)), curVals(5), curVals(6), CShort(Val(curVals(7))), curVals(8))
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try
    End Sub

    Public Sub RemoveContents()
        Dim intCenturns

        Try
            'deletes all elements from the collection
            If mcolPowerOfAttorney.Count > 0 Then
                ' Deleting from the last position down keeps the positions still to be visited
                ' valid. With three entries it removes 3, 2, then 1; counting up would shift
                ' entries and run past the end.
                For intCenturns = mcolPowerOfAttorney.Count To 1 Step -1
                    Delete(intCenturns)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when every entry was written. Any failure is rethrown wrapped and leaves
    ''' RecordChanges set. With mIsDelExisting True, every stored row of dblAcNo is deleted first,
    ''' and each entry is then inserted as new whatever its AutoID.
    ''' </summary>
    Public Function Save(ByRef intAddEdit As AcAddEditEnum, Optional ByVal mIsDelExisting As Boolean = False) As Boolean
        Dim lngCounter As Object
        Dim lngNextNumber As Integer
        Dim objNewPowerOfAttorney As bPowerOfAttorney
        Dim objChangeHistory As bChangeHistory
        Dim fDate As Object
        Dim objPowerOfAttorneyOrig As bPowerOfAttorneyColl
        Dim objRunningNumbers As bRunningNumbers
        Dim dtsList As DataTable
        Dim drList As DataRow
        Try

            objNewPowerOfAttorney = New bPowerOfAttorney
            objChangeHistory = New bChangeHistory
            objRunningNumbers = New bRunningNumbers
            fDate = Nothing


            If mIsDelExisting = True Then
                dtsList = objNewPowerOfAttorney.GetList(dblAcNo)
                For Each drList In dtsList.Rows
                    ' Rows are identified by branch code and Auto together, the same pair
                    ' GetRecord takes.
                    objNewPowerOfAttorney.DeleteRecord(drList.Item("BranchCode"), drList.Item("Auto"))
                Next
            End If

            ' Item i of the originals is the stored row of item i in this collection, read by its
            ' AutoID.
            objPowerOfAttorneyOrig = AlignStored()

            If RecordChanges = True Then
                ' One batch number is drawn per save, so every history entry written below shares
                ' it. Without RecordChanges it stays 0 and is never passed on.
                lngNextNumber = objRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If

            With mcolPowerOfAttorney
                For lngCounter = 1 To .Count
                    'records that already exist are updated when changed,
                    'new ones are inserted, and so is every one when the stored rows were deleted above
                    If .Item(lngCounter).AutoID <> 0 And Not mIsDelExisting Then
                        ' The working date of the entry's branch is fetched for each updated entry
                        ' and stamped on its history entries.
                        fDate = FetchWorkingDate(.Item(lngCounter).BranchCode) 'that is the effective working date for this particular branch
                        ' Loads the stored row into the working object before the entry's fields
                        ' are copied over it. That object is reused for every entry in the loop.
                        objNewPowerOfAttorney.GetRecord(.Item(lngCounter).BranchCode, .Item(lngCounter).AutoID)

                        ' Each row is compared with its own stored row. Only these six fields
                        ' decide whether the row is updated.
                        If .Item(lngCounter).Name <> objPowerOfAttorneyOrig.Item(lngCounter).Name Or
                        .Item(lngCounter).Limit <> objPowerOfAttorneyOrig.Item(lngCounter).Limit Or
                        .Item(lngCounter).Designation <> objPowerOfAttorneyOrig.Item(lngCounter).Designation Or
                        .Item(lngCounter).ExpiryDate <> objPowerOfAttorneyOrig.Item(lngCounter).ExpiryDate Or
                        .Item(lngCounter).EffectiveDate <> objPowerOfAttorneyOrig.Item(lngCounter).EffectiveDate Or
                        .Item(lngCounter).Status <> objPowerOfAttorneyOrig.Item(lngCounter).Status Then

                            objNewPowerOfAttorney.AutoID = .Item(lngCounter).AutoID
                            objNewPowerOfAttorney.BranchCode = .Item(lngCounter).BranchCode
                            objNewPowerOfAttorney.Acno = .Item(lngCounter).Acno
                            objNewPowerOfAttorney.Name = .Item(lngCounter).Name
                            objNewPowerOfAttorney.Limit = .Item(lngCounter).Limit
                            objNewPowerOfAttorney.Designation = .Item(lngCounter).Designation
                            objNewPowerOfAttorney.ExpiryDate = .Item(lngCounter).ExpiryDate
                            objNewPowerOfAttorney.EffectiveDate = .Item(lngCounter).EffectiveDate
                            objNewPowerOfAttorney.Status = .Item(lngCounter).Status
                            objNewPowerOfAttorney.InsertUpdateRecord(DataUpdateEnum.Update)

                            If RecordChanges = True Then

                                ' Each differing field gets its own history entry with old and new
                                ' values, so one updated row can add up to six entries under the
                                ' same batch number.
                                If .Item(lngCounter).Name <> objPowerOfAttorneyOrig.Item(lngCounter).Name Then
                                    objChangeHistory.AddChanges(.Item(lngCounter).BranchCode, lngNextNumber, "PowerOfAttorney", "Name", objPowerOfAttorneyOrig.Item(lngCounter).Name,
                                                                "Old Name : " & objPowerOfAttorneyOrig.Item(lngCounter).Name, .Item(lngCounter).Name, "New Name : " & .Item(lngCounter).Name,
                                                                .Item(lngCounter).Acno, 0, fDate, lngUserID, 0, 0, 0, DBNull.Value, objNewPowerOfAttorney.AutoID, 0, AccountOpeningProcessEnum.EditPowerOfAttorney, Nothing)
                                End If

                                If .Item(lngCounter).Limit <> objPowerOfAttorneyOrig.Item(lngCounter).Limit Then
                                    objChangeHistory.AddChanges(.Item(lngCounter).BranchCode, lngNextNumber, "PowerOfAttorney", "Limit", objPowerOfAttorneyOrig.Item(lngCounter).Limit, "Old Limit : " & objPowerOfAttorneyOrig.Item(lngCounter).Limit, .Item(lngCounter).Limit, "New Limit : " & .Item(lngCounter).Limit, .Item(lngCounter).Acno, 0, fDate, lngUserID, 0, 0, 0, DBNull.Value, objNewPowerOfAttorney.AutoID, 0, AccountOpeningProcessEnum.EditPowerOfAttorney, Nothing)
                                End If

                                If .Item(lngCounter).Designation <> objPowerOfAttorneyOrig.Item(lngCounter).Designation Then
                                    objChangeHistory.AddChanges(.Item(lngCounter).BranchCode, lngNextNumber, "PowerOfAttorney", "Designation", objPowerOfAttorneyOrig.Item(lngCounter).Designation, "Old Designation : " & objPowerOfAttorneyOrig.Item(lngCounter).Designation, .Item(lngCounter).Designation, "New Designation : " & .Item(lngCounter).Designation, .Item(lngCounter).Acno, 0, fDate, lngUserID, 0, 0, 0, DBNull.Value, objNewPowerOfAttorney.AutoID, 0, AccountOpeningProcessEnum.EditPowerOfAttorney, Nothing)
                                End If

                                If .Item(lngCounter).ExpiryDate <> objPowerOfAttorneyOrig.Item(lngCounter).ExpiryDate Then
                                    objChangeHistory.AddChanges(.Item(lngCounter).BranchCode, lngNextNumber, "PowerOfAttorney", "ExpiryDate", objPowerOfAttorneyOrig.Item(lngCounter).ExpiryDate, "Old ExpiryDate : " & objPowerOfAttorneyOrig.Item(lngCounter).ExpiryDate, .Item(lngCounter).ExpiryDate, "New ExpiryDate : " & .Item(lngCounter).ExpiryDate, .Item(lngCounter).Acno, 0, fDate, lngUserID, 0, 0, 0, DBNull.Value, objNewPowerOfAttorney.AutoID, 0, AccountOpeningProcessEnum.EditPowerOfAttorney, Nothing)
                                End If

                                If .Item(lngCounter).EffectiveDate <> objPowerOfAttorneyOrig.Item(lngCounter).EffectiveDate Then
                                    objChangeHistory.AddChanges(.Item(lngCounter).BranchCode, lngNextNumber, "PowerOfAttorney", "EffectiveDate", objPowerOfAttorneyOrig.Item(lngCounter).EffectiveDate, "Old EffectiveDate : " & objPowerOfAttorneyOrig.Item(lngCounter).EffectiveDate, .Item(lngCounter).EffectiveDate, "New EffectiveDate : " & .Item(lngCounter).EffectiveDate, .Item(lngCounter).Acno, 0, fDate, lngUserID, 0, 0, 0, DBNull.Value, objNewPowerOfAttorney.AutoID, 0, AccountOpeningProcessEnum.EditPowerOfAttorney, Nothing)
                                End If

                                If .Item(lngCounter).Status <> objPowerOfAttorneyOrig.Item(lngCounter).Status Then
                                    objChangeHistory.AddChanges(.Item(lngCounter).BranchCode, lngNextNumber, "PowerOfAttorney", "Status", objPowerOfAttorneyOrig.Item(lngCounter).Status, "Old Status : " & objPowerOfAttorneyOrig.Item(lngCounter).Status, .Item(lngCounter).Status, "New Status : " & .Item(lngCounter).Status, .Item(lngCounter).Acno, 0, fDate, lngUserID, 0, 0, 0, DBNull.Value, objNewPowerOfAttorney.AutoID, 0, AccountOpeningProcessEnum.EditPowerOfAttorney, Nothing)
                                End If
                            End If
                        End If
                    Else
                        ' AutoID is cleared so that a value left on the shared working object by
                        ' an earlier entry is not carried into the insert.
                        objNewPowerOfAttorney.AutoID = 0
                        objNewPowerOfAttorney.BranchCode = .Item(lngCounter).BranchCode
                        objNewPowerOfAttorney.Acno = .Item(lngCounter).Acno
                        objNewPowerOfAttorney.Name = .Item(lngCounter).Name
                        objNewPowerOfAttorney.Limit = .Item(lngCounter).Limit
                        objNewPowerOfAttorney.Designation = .Item(lngCounter).Designation
                        objNewPowerOfAttorney.ExpiryDate = .Item(lngCounter).ExpiryDate
                        objNewPowerOfAttorney.EffectiveDate = .Item(lngCounter).EffectiveDate
                        objNewPowerOfAttorney.Status = .Item(lngCounter).Status
                        objNewPowerOfAttorney.InsertUpdateRecord(DataUpdateEnum.Insert)

                        If RecordChanges = True Then
                            ' A new row gets a single history entry marked "New Record". It takes
                            ' the AutoID as the working object holds it after the insert.
                            objChangeHistory.AddChanges(.Item(lngCounter).BranchCode, lngNextNumber, "PowerOfAttorney", "Name", "New Record", "New Record", "New Record", "New Record", .Item(lngCounter).Acno, 0, fDate, lngUserID, 0, 0, 0, DBNull.Value, objNewPowerOfAttorney.AutoID, 0, AccountOpeningProcessEnum.EditPowerOfAttorney, Nothing)
                        End If
                    End If
                Next lngCounter
            End With

            Save = True

            ' This is cleared only after the loop completes, so a failed save keeps change
            ' recording on for a retry.
            RecordChanges = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Save", g_modName)
        Finally
            objNewPowerOfAttorney = Nothing
            objPowerOfAttorneyOrig = Nothing
            objChangeHistory = Nothing
            objRunningNumbers = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The stored row of each entry, in this collection's order, read by its AutoID. An entry
    ''' without an AutoID gets a blank object.
    ''' </summary>
    Private Function AlignStored() As bPowerOfAttorneyColl
        Dim aligned As New bPowerOfAttorneyColl
        Dim i As Short
        Dim objStored As bPowerOfAttorney
        For i = 1 To Me.Count
            objStored = New bPowerOfAttorney
            If Item(i).AutoID <> 0 Then objStored.GetRecord(Item(i).BranchCode, Item(i).AutoID)
            ' Entries are added without a key, so position i here matches position i in this
            ' collection. Save pairs each entry with its stored row by that position.
            aligned.mcolPowerOfAttorney.Add(objStored)
        Next
        Return aligned
    End Function

    ''' <summary>
    ''' Clears the entries and tells the garbage collector that no finaliser needs to run for this
    ''' object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag makes a second Dispose do nothing.
        If Not Me.disposed Then
            ' Note that this is not thread safe.
            Me.disposed = True
            RemoveContents()
        End If
    End Sub


End Class
