''' <summary>
''' Holds the loan references of one account in memory, loads them from a delimited list and writes
''' them back with optional change-history entries. GetRecords fetches the stored list for an
''' account number, passes it through GetStrings with "^" and "|", and FillCollection clears the
''' collection and turns each record into a bLoanReference through Add. Callers then read or change
''' entries by 1-based position through Item, Delete and Count. Save reloads the stored list for the
''' same account and compares it with the in-memory entries position by position, updating changed
''' entries and inserting those whose Auto is 0; when RecordChanges is set, it also logs each
''' change. GetRecords should therefore run before Save, so that dblAcno names the account Save
''' reloads.
''' </summary>
Public Class bLoanReferenceColl : Inherits BusinessCommon : Implements IDisposable
    Private disposed As Boolean = False
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLoanReferenceColl"
    ''' <summary>
    ''' A 1-based Visual Basic Collection of bLoanReference objects, keyed by the string form of the
    ''' number Add picks; Item and Delete address it by position, not by key.
    ''' </summary>
    Private mcolLoanReference As New Collection
    ''' <summary>
    ''' Set by GetRecords and read by Save to reload the stored list, so it must hold the account
    ''' being saved.
    ''' </summary>
    Public dblAcno As Double
    ''' <summary>
    ''' Passed to every change-history entry Save writes, as the user who made the change.
    ''' </summary>
    Public lngUserID As Integer
    Public strError As String
    ''' <summary>
    ''' When True, Save takes a batch number and logs field changes and new records; Save sets it
    ''' back to False afterwards, so each logged save needs it set again.
    ''' </summary>
    Public RecordChanges As Boolean
    Public ReadOnly Property Count() As Short
        Get
            ' CShort throws an OverflowException if the collection ever holds more than 32767
            ' entries.
            Return CShort(mcolLoanReference.Count)
        End Get
    End Property

    Public Sub GetRecords(ByVal pAcno As Double)

        Try
            ' Kept before loading so that a later Save reloads the same account for its
            ' comparison.
            dblAcno = pAcno
            FillCollection(GetStrings(New bLoanReference().GetList(pAcno), "^", "|"))
            Exit Sub

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Each "|"-separated record must carry at least 12 "^"-separated fields in Add's parameter
    ''' order; field 1 goes through Val and fields 3 and 11 through CInt, so non-numeric text in
    ''' fields 3 or 11 throws.
    ''' </summary>
    Private Sub FillCollection(ByRef strList As String)

        Dim lngCnt As Short
        Dim objAddrs As bLoanReference
        Dim booYN As Boolean
        Dim strTemp() As String
        Dim Buffer(), Buffer1() As String

        Try
            ' Cleared first, so a reload replaces the entries rather than appending to them, and
            ' an empty list leaves the collection empty.
            RemoveContents()
            If strList = "" Then Exit Sub

            ' A trailing "|" yields an empty last record; Split of an empty string gives one
            ' element, so Buffer1(1) then throws and the error is wrapped and rethrown.
            Buffer = Split(strList, "|")

            For lngCnt = 0 To Buffer.GetLength(0) - 1
                Buffer1 = Split(Buffer(lngCnt), "^")
                ' The result is not checked, because Add either returns True or throws.
                booYN = Add(Buffer1(0), Val(Buffer1(1)), Buffer1(2), CInt(Buffer1(3)), Buffer1(4), Buffer1(5), Buffer1(6), Buffer1(7), Buffer1(8), Buffer1(9), Buffer1(10), CInt(Buffer1(11)))
            Next

            Exit Sub

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", gModuleName)

        End Try

    End Sub
    Public Sub RemoveContents()

        Try
            If mcolLoanReference.Count > 0 Then
                ' Removal runs from the last position down to 1 because removing an entry shifts
                ' the later ones forward. With three entries, deleting 3, then 2, then 1 always
                ' hits a valid position, whereas counting upward would reach position 3 after only
                ' one entry is left.
                For lngCounter As Integer = mcolLoanReference.Count To 1 Step -1
                    Delete(CShort(lngCounter))
                Next
            End If
            Exit Sub

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)

        End Try

    End Sub

    Public Function Item(ByRef Index As Object) As bLoanReference

        Try
            ' A position past the end yields a new, blank bLoanReference instead of an error. With
            ' two entries, Item(3) returns an empty object, which lets Save compare extra
            ' in-memory rows against blank values. Zero or negative positions reach the collection
            ' and throw.
            If Index > mcolLoanReference.Count Then
                Return New bLoanReference
            End If

            Return CType(mcolLoanReference.Item(Index), bLoanReference)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Removes by position, so every later entry moves up one place; it returns True or throws.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean

        Try
            mcolLoanReference.Remove(CInt(Index))
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' pAuto is the stored row's identifier: Save treats 0 as a new row to insert and any other
    ''' value as an existing row to update.
    ''' </summary>
    Public Function Add(ByVal pAuto As Object, ByVal pAcno As Double, ByVal pRefName As String, ByVal pBranchCode As Integer, ByVal pAdd1 As String, ByVal pAdd2 As String, ByVal pAdd3 As String, ByVal pCity As String, ByVal pPin As String, ByVal pPhone As String, ByVal pFax As String, ByVal pStatus As Integer) As Boolean

        Dim Index As Short
        Dim objLoanReference As Object
        Try
            ' The key is the position at the time of adding. After a middle entry is deleted,
            ' Count + 1 can equal a key still in use; the next free number is taken then.
            Index = CShort(NextFreeKey(mcolLoanReference))
            'Create a object
            objLoanReference = New bLoanReference
            'Set the properties passed into the method
            With objLoanReference
                .Auto = pAuto
                .AcNo = pAcno
                .RefName = pRefName
                .BranchCode = pBranchCode
                .Add1 = pAdd1
                .Add2 = pAdd2
                .Add3 = pAdd3
                .City = pCity
                .Pin = pPin
                .Phone = pPhone
                .Fax = pFax
                .Status = pStatus
            End With

            ' The key is never used for lookup in this class, but it must be unique, or
            ' Collection.Add throws.
            mcolLoanReference.Add(objLoanReference, CStr(Index))

            'Return true if Successful
            Add = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Errors here are not wrapped by LANVOVEXError, unlike the other members.
    ''' </summary>
    Public Function Save(ByRef intAddEdit As Enums.EnumClass.AcAddEditEnum) As Boolean

        ' Works only on the entries now in the collection: entries removed from the collection are
        ' not written back by this loop.
        Dim lngCnt As Integer
        Dim strEffDate As Object
        Dim lngAuthUserID As Integer
        Dim objLoanReference As New bLoanReference
        Dim objLoanReferenceOld As New bLoanReferenceColl
        Dim objChangeHist As New bChangeHistory
        Dim objRunNumbers As bRunningNumbers

        ' A fresh copy of the stored list is the baseline for both the update decision and the old
        ' values in the change history.
        objLoanReferenceOld.GetRecords(dblAcno)

        If RecordChanges Then
            ' One batch number groups all history entries of this save; it is held in
            ' lngAuthUserID and passed to every AddChanges call below.
            lngAuthUserID = CInt(New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))
        End If

        With mcolLoanReference
            For lngCnt = 1 To .Count
                ' Pairing with the old list is by position, so it is only correct while the
                ' in-memory order matches the order GetList returns. If the in-memory list is
                ' longer, Item returns a blank object and every field counts as changed.
                If .Item(lngCnt).Auto <> 0 Then
                    strEffDate = FetchWorkingDate(.Item(lngCnt).BranchCode)
                    ' The row is read by branch and Auto first, and its fields are then
                    ' overwritten, so the update goes to that stored row.
                    objLoanReference.GetRecord(.Item(lngCnt).BranchCode, .Item(lngCnt).Auto)
                    ' Nine fields are compared; AcNo and BranchCode are not, so a change to those
                    ' alone does not trigger an update.
                    If (.Item(lngCnt).RefName <> objLoanReferenceOld.Item(lngCnt).RefName) Or (.Item(lngCnt).Add1 <> objLoanReferenceOld.Item(lngCnt).Add1) Or (.Item(lngCnt).Add2 <> objLoanReferenceOld.Item(lngCnt).Add2) Or (.Item(lngCnt).Add3 <> objLoanReferenceOld.Item(lngCnt).Add3) Or (.Item(lngCnt).City <> objLoanReferenceOld.Item(lngCnt).City) Or (.Item(lngCnt).Pin <> objLoanReferenceOld.Item(lngCnt).Pin) Or (.Item(lngCnt).Phone <> objLoanReferenceOld.Item(lngCnt).Phone) Or (.Item(lngCnt).Fax <> objLoanReferenceOld.Item(lngCnt).Fax) Or (.Item(lngCnt).Status <> objLoanReferenceOld.Item(lngCnt).Status) Then
                        objLoanReference.Auto = .Item(lngCnt).Auto
                        objLoanReference.AcNo = .Item(lngCnt).AcNo
                        objLoanReference.RefName = .Item(lngCnt).RefName
                        objLoanReference.BranchCode = .Item(lngCnt).BranchCode
                        objLoanReference.Add1 = .Item(lngCnt).Add1
                        objLoanReference.Add2 = .Item(lngCnt).Add2
                        objLoanReference.Add3 = .Item(lngCnt).Add3
                        objLoanReference.City = .Item(lngCnt).City
                        objLoanReference.Pin = .Item(lngCnt).Pin
                        objLoanReference.Phone = .Item(lngCnt).Phone
                        objLoanReference.Fax = .Item(lngCnt).Fax
                        objLoanReference.Status = .Item(lngCnt).Status
                        objLoanReference.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                        ' One history entry is written per changed field. For example, if only
                        ' City changed for the entry with Auto 57, a single "City" entry is logged
                        ' with the old and new city.
                        If RecordChanges Then

                            If .Item(lngCnt).RefName <> objLoanReferenceOld.mcolLoanReference(lngCnt).RefName Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "RefName", objLoanReferenceOld.mcolLoanReference(lngCnt).RefName, "Old RefName : " & objLoanReferenceOld.mcolLoanReference(lngCnt).RefName, .Item(lngCnt).RefName, "New RefName : " & .Item(lngCnt).RefName, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                            If .Item(lngCnt).Add1 <> objLoanReferenceOld.mcolLoanReference(lngCnt).Add1 Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "Add1", objLoanReferenceOld.mcolLoanReference(lngCnt).Add1, "Old Add1 : " & objLoanReferenceOld.mcolLoanReference(lngCnt).Add1, .Item(lngCnt).Add1, "New Add1 : " & .Item(lngCnt).Add1, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                            If .Item(lngCnt).Add2 <> objLoanReferenceOld.mcolLoanReference(lngCnt).Add2 Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "Add2", objLoanReferenceOld.mcolLoanReference(lngCnt).Add2, "Old Add2 : " & objLoanReferenceOld.mcolLoanReference(lngCnt).Add2, .Item(lngCnt).Add2, "New Add2 : " & .Item(lngCnt).Add2, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                            If .Item(lngCnt).Add3 <> objLoanReferenceOld.mcolLoanReference(lngCnt).Add3 Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "Add3", objLoanReferenceOld.mcolLoanReference(lngCnt).Add3, "Old Add3 : " & objLoanReferenceOld.mcolLoanReference(lngCnt).Add3, .Item(lngCnt).Add3, "New Add3 : " & .Item(lngCnt).Add3, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                            If .Item(lngCnt).City <> objLoanReferenceOld.mcolLoanReference(lngCnt).City Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "City", objLoanReferenceOld.mcolLoanReference(lngCnt).City, "Old City : " & objLoanReferenceOld.mcolLoanReference(lngCnt).City, .Item(lngCnt).City, "New City : " & .Item(lngCnt).City, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                            If .Item(lngCnt).Pin <> objLoanReferenceOld.mcolLoanReference(lngCnt).Pin Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "Pin", objLoanReferenceOld.mcolLoanReference(lngCnt).Pin, "Old Pin : " & objLoanReferenceOld.mcolLoanReference(lngCnt).Pin, .Item(lngCnt).Pin, "New Pin : " & .Item(lngCnt).Pin, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                            If .Item(lngCnt).Fax <> objLoanReferenceOld.mcolLoanReference(lngCnt).Fax Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "Fax", objLoanReferenceOld.mcolLoanReference(lngCnt).Fax, "Old Fax : " & objLoanReferenceOld.mcolLoanReference(lngCnt).Fax, .Item(lngCnt).Fax, "New Fax : " & .Item(lngCnt).Fax, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                            If .Item(lngCnt).Status <> objLoanReferenceOld.mcolLoanReference(lngCnt).Status Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "Status", objLoanReferenceOld.mcolLoanReference(lngCnt).Status, "Old Status : " & objLoanReferenceOld.mcolLoanReference(lngCnt).Status, .Item(lngCnt).Status, "New Status : " & .Item(lngCnt).Status, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                            If .Item(lngCnt).Phone <> objLoanReferenceOld.mcolLoanReference(lngCnt).Phone Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "Phone", objLoanReferenceOld.mcolLoanReference(lngCnt).Phone, "Old Phone : " & objLoanReferenceOld.mcolLoanReference(lngCnt).Phone, .Item(lngCnt).Phone, "New Phone : " & .Item(lngCnt).Phone, .Item(lngCnt).Acno, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)
                        End If
                    End If
                Else
                    ' The same objLoanReference instance is reused for each entry, so every field
                    ' is set again here before the insert.
                    strEffDate = FetchWorkingDate(.Item(lngCnt).BranchCode)
                    ' Auto is forced to 0 so that InsertUpdateRecord treats the entry as a new
                    ' row.
                    objLoanReference.Auto = 0
                    objLoanReference.AcNo = .Item(lngCnt).Acno
                    objLoanReference.RefName = .Item(lngCnt).RefName
                    objLoanReference.BranchCode = .Item(lngCnt).BranchCode
                    objLoanReference.Add1 = .Item(lngCnt).Add1
                    objLoanReference.Add2 = .Item(lngCnt).Add2
                    objLoanReference.Add3 = .Item(lngCnt).Add3
                    objLoanReference.City = .Item(lngCnt).City
                    objLoanReference.Pin = .Item(lngCnt).Pin
                    objLoanReference.Phone = .Item(lngCnt).Phone
                    objLoanReference.Fax = .Item(lngCnt).Fax
                    objLoanReference.Status = .Item(lngCnt).Status
                    objLoanReference.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    ' A new row is logged as a single entry under the field name "Status", with
                    ' "New Record" as both its old and new value.
                    If RecordChanges Then objChangeHist.AddChanges(.Item(lngCnt).BranchCode, lngAuthUserID, "LoanReference", "Status", "New Record", "New Record", "New Record", "LoanReference:" & objLoanReference.RefName, objLoanReference.AcNo, 0, strEffDate, lngUserID, 0, 0, 0, DBNull.Value, objLoanReference.Auto, 0, Enums.EnumClass.AccountOpeningProcessEnum.AdminMails, Nothing)

                End If
            Next
        End With

        Save = True

        ' Reset only on success, so a save that throws leaves logging switched on for a retry.
        RecordChanges = False

        objLoanReference = Nothing
        objLoanReferenceOld = Nothing
        objChangeHist = Nothing
        objRunNumbers = Nothing

    End Function
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated Dispose calls harmless; only the first call clears the
        ' collection.
        If Not Me.disposed Then
            Me.disposed = True
            RemoveContents()
        End If
    End Sub

#Region " IDisposable Support "
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Both public and private disposal go through this one path, so clearing the collection
        ' happens in one place.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
