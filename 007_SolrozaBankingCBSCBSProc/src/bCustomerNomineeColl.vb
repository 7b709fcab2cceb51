' Keeps an in-memory, one-based list of nominee objects for a customer, loads it from the database
' and writes it back with change history. Loading runs GetRecords, then FillCollection, then Add
' once per row. Add copies the fields of the shared MyCustNominee staging object into a new entry,
' so callers fill MyCustNominee (after InitNewCustNominee) before each Add. Save reloads the
' stored nominees of pblCustNo as a snapshot, updates entries that have an AutoID and inserts
' those without one. When RecordChanges is set, Save also logs differences through objHist under
' pBatchID.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bCustomerNomineeColl
	Inherits BusinessCommon
	Implements System.Collections.IEnumerable

	''' <summary>
	''' Passed with the method name to LANVOVEXError whenever a method here rethrows.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerNomineeColl"
	'local variable to hold collection
    Private mcolCustNominees As New Collection

	''' <summary>
	''' Staging object: Add copies its fields into a new entry, and FillCollection loads each row
	''' into it. FillCollection leaves it Nothing when it ends, so InitNewCustNominee must run
	''' before the next Add.
	''' </summary>
	Public MyCustNominee As bCustomerNominee

	''' <summary>
	''' History batch number for Save. When it is zero and RecordChanges is set, Save takes the next
	''' ChangeHistoryBatchID running number and keeps it here, so later saves reuse that batch until
	''' a caller resets it.
	''' </summary>
	Public pBatchID As Integer
	''' <summary>
	''' Passed into each history entry that Save writes.
	''' </summary>
	Public pCorrOpr As Integer

	''' <summary>
	''' When True, Save writes change history. When False, Save only writes the nominee rows.
	''' </summary>
	Public RecordChanges As Boolean
	''' <summary>
	''' Save resets this to False at its start and sets it to True once any history entry is
	''' written.
	''' </summary>
	Public bFieldsChanged As Boolean
	''' <summary>
	''' Customer whose stored nominees Save reloads as its comparison snapshot; that reload passes
	''' no branch code.
	''' </summary>
	Public pblCustNo As Integer
	''' <summary>
	''' Save creates this if the caller has not supplied one.
	''' </summary>
	Public objHist As bChangeHistory

	''' <summary>
	''' The collection count is narrowed to Short, so CShort raises an overflow past 32767 entries.
	''' </summary>
	Public ReadOnly Property Count() As Short
		Get
            Count = CShort(mcolCustNominees.Count)
		End Get
	End Property

	''' <summary>
	''' Index is a one-based position. A value past Count returns a fresh empty nominee instead of
	''' raising, which Save's snapshot comparisons rely on. Zero or below is left to the collection,
	''' whose error is wrapped and rethrown.
	''' </summary>
	Public Function Item(ByRef Index As Object) As bCustomerNominee
		Try


            If Index > mcolCustNominees.Count Then Return New bCustomerNominee


            Item = CType(mcolCustNominees.Item(Index), bCustomerNominee)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", gModuleName)
        End Try
	End Function

	''' <summary>
	''' Removes by one-based position, so every later entry moves down one place.
	''' </summary>
	Public Function Delete(ByVal Index As Short) As Boolean
		Try


            mcolCustNominees.Remove(CInt(Index))
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)
        End Try
	End Function

	''' <summary>
	''' MyCustNominee must be set first. Add copies its ten fields into a new object, so the staging
	''' object can be reloaded for the next row without altering entries already stored.
	''' </summary>
	Public Function Add() As Boolean
		Dim lngMaxNum As Short
		Dim objNominee As Object
        Dim MyCustomerNominee As bCustomerNominee

        Const SubName As String = "Add"

        Try
            MyCustomerNominee = New bCustomerNominee

            ' The key is normally the new position as text. With two entries, the third gets key "3".
            ' A number already in use as a key is skipped.
            lngMaxNum = NextFreeKey(mcolCustNominees)

            With MyCustomerNominee
                .AutoID = MyCustNominee.AutoID
                .BranchCode = MyCustNominee.BranchCode
                .CustNo = MyCustNominee.CustNo
                .Name = MyCustNominee.Name
                .Percentage = MyCustNominee.Percentage
                .Relation = MyCustNominee.Relation
                .RelationCode = MyCustNominee.RelationCode
                .Status = MyCustNominee.Status
                .BirthDate = MyCustNominee.BirthDate
                .NomineeCustNo = MyCustNominee.NomineeCustNo
            End With
            mcolCustNominees.Add(MyCustomerNominee, CStr(lngMaxNum))
            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", gModuleName)
        Finally
            MyCustomerNominee = Nothing
            objNominee = Nothing
        End Try
	End Function

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return Nothing

	End Function
    ''' <summary>
    ''' Uses the one-argument GetList when no branch code is given and otherwise passes the branch
    ''' code too. The returned table then replaces the current contents.
    ''' </summary>
    Public Sub GetRecords(ByVal lgCustNo As Integer, Optional ByRef lgBranchCode As Object = Nothing)
        Dim bCustNominee As bCustomerNominee
        Dim dt As New DataTable

        Const SubName As String = "GetRecords"
        Try
            bCustNominee = New bCustomerNominee

            If IsNothing(lgBranchCode) Then
                dt = bCustNominee.GetList(lgCustNo)
            Else
                dt = bCustNominee.GetList(lgCustNo, lgBranchCode)
            End If

            Me.FillCollection(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, SubName, gModuleName)
        Finally
            bCustNominee = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Clears the list first so a reload never appends to old entries. Column 0 of each row must
    ''' hold a nominee AutoID, which GetRecord loads into the staging object before Add copies it. A
    ''' null or empty table leaves the list empty, and the Finally still sets MyCustNominee to
    ''' Nothing on those early exits.
    ''' </summary>
    Private Sub FillCollection(ByRef dt As DataTable)
        Dim dRow As DataRow

        Const SubName As String = "FillCollection"
        Try
            Me.RemoveContents()

            If IsNothing(dt) Then Exit Sub
            If dt.Rows.Count <= 0 Then Exit Sub

            InitNewCustNominee()
            For Each dRow In dt.Rows
                Me.MyCustNominee.GetRecord(CInt(dRow(0)))
                Me.Add()
            Next dRow

        Catch ex As Exception
            Throw LANVOVEXError(ex, SubName, gModuleName)
        Finally
            Me.MyCustNominee = Nothing
        End Try
    End Sub

    Public Sub RemoveContents()
        Dim intIndx As Object

        Const SubName As String = "RemoveContents"
        Try
            If mcolCustNominees.Count > 0 Then
                ' Walks from the end because Delete shifts later positions down; counting up from
                ' 1 would pass the shrinking Count partway through. With three entries it deletes
                ' 3, then 2, then 1.
                For intIndx = mcolCustNominees.Count To 1 Step -1
                    Me.Delete(CShort(intIndx))
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, SubName, gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Gives Add a fresh staging object and always returns Nothing.
    ''' </summary>
    Public Function InitNewCustNominee() As Object
        Const SubName As String = "InitNewCustNominee"

        Try
            MyCustNominee = New bCustomerNominee
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, SubName, gModuleName)
        End Try
    End Function

	''' <summary>
	''' Returns True unless an error is rethrown. Save issues only updates and inserts; it deletes
	''' no stored nominee.
	''' </summary>
	Public Function Save() As Boolean
        Dim IntVar As Object
        Dim ChangeDate As Object
        Dim MyCustomerNominee As bCustomerNominee
        Dim MyCustomerNomineeColl As bCustomerNomineeColl
        Dim MyRunNu As bRunningNumbers

        Const SubName As String = "Save"

        Try
            MyCustomerNominee = New bCustomerNominee
            MyRunNu = New bRunningNumbers
            MyCustomerNomineeColl = New bCustomerNomineeColl

            If objHist Is Nothing Then
                objHist = New bChangeHistory()
            End If

            ' Snapshot of the stored values taken before any write, so later comparisons set old
            ' values against new ones.
            MyCustomerNomineeColl.GetRecords(pblCustNo)

            If pBatchID = 0 And RecordChanges = True Then
                pBatchID = CInt(MyRunNu.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
            End If
            bFieldsChanged = False
            With mcolCustNominees
                For IntVar = 1 To .Count
                    ' An AutoID of zero marks an entry that is not yet stored. Any other AutoID
                    ' takes the update path.
                    If .Item(IntVar).AutoID <> 0 Then
                        ChangeDate = FetchWorkingDate(.Item(IntVar).BranchCode)
                        ' Loads the stored row into the scratch object, then overwrites the ten
                        ' copied fields before the update.
                        MyCustomerNominee.GetRecord(CInt(.Item(IntVar).AutoID))
                        MyCustomerNominee.AutoID = .Item(IntVar).AutoID
                        MyCustomerNominee.BranchCode = .Item(IntVar).BranchCode
                        MyCustomerNominee.CustNo = .Item(IntVar).CustNo
                        MyCustomerNominee.BirthDate = .Item(IntVar).BirthDate
                        MyCustomerNominee.Relation = .Item(IntVar).Relation
                        MyCustomerNominee.Name = .Item(IntVar).Name
                        MyCustomerNominee.Percentage = .Item(IntVar).Percentage
                        MyCustomerNominee.RelationCode = .Item(IntVar).RelationCode
                        MyCustomerNominee.Status = .Item(IntVar).Status
                        MyCustomerNominee.NomineeCustNo = .Item(IntVar).NomineeCustNo
                        MyCustomerNominee.InsertUpdateRecord(DataUpdateEnum.Update)
                        ' History compares entries by position against the snapshot, so both lists
                        ' must come back in the same order. A position past the snapshot's end
                        ' gets Item's empty nominee, so each compared field there is logged unless
                        ' it equals its default. Only BirthDate, Relation, Name and Percentage are
                        ' logged; changes to RelationCode, Status and NomineeCustNo are saved
                        ' without history.
                        If RecordChanges = True Then
                            ' Birth dates are compared only when both sides are valid dates, so a
                            ' blank old or new date writes no entry.
                            If IsDate(.Item(IntVar).BirthDate) = True And IsDate(MyCustomerNomineeColl.Item(IntVar).BirthDate) = True Then
                                If CDate(.Item(IntVar).BirthDate) <> CDate(MyCustomerNomineeColl.Item(IntVar).BirthDate) Then
                                    objHist.AddChanges(.Item(IntVar).BranchCode, pBatchID, "CustomerNominee", "BirthDate", CStr(MyCustomerNomineeColl.Item(IntVar).BirthDate), "Old Birth Date: " & MyCustomerNomineeColl.Item(IntVar).BirthDate, CStr(.Item(IntVar).BirthDate), "New Birth Date: " & .Item(IntVar).BirthDate, .Item(IntVar).CustNo, 0, ChangeDate, pCorrOpr, 0, 0, 0, DBNull.Value, MyCustomerNominee.AutoID)
                                    bFieldsChanged = True
                                End If
                            End If
                            'Relation
                            If .Item(IntVar).Relation <> MyCustomerNomineeColl.Item(IntVar).Relation Then
                                ' For example, with old Relation "Son" and new "Father", the entry
                                ' holds "Son", "Old Relation: Son", "Father" and "New Relation:
                                ' Father".
                                objHist.AddChanges(.Item(IntVar).BranchCode, pBatchID, "CustomerNominee", "Relation", MyCustomerNomineeColl.Item(IntVar).Relation, "Old Relation: " & MyCustomerNomineeColl.Item(IntVar).Relation, CStr(.Item(IntVar).Relation), "New Relation: " & .Item(IntVar).Relation, .Item(IntVar).CustNo, 0, ChangeDate, pCorrOpr, 0, 0, 0, DBNull.Value, MyCustomerNominee.AutoID)
                                bFieldsChanged = True
                            End If
                            'Name
                            If .Item(IntVar).Name <> MyCustomerNomineeColl.Item(IntVar).Name Then
                                objHist.AddChanges(.Item(IntVar).BranchCode, pBatchID, "CustomerNominee", "Name", MyCustomerNomineeColl.Item(IntVar).Name, "Old Name: " & MyCustomerNomineeColl.Item(IntVar).Name, CStr(.Item(IntVar).Name), "New Name: " & .Item(IntVar).Name, .Item(IntVar).CustNo, 0, ChangeDate, pCorrOpr, 0, 0, 0, DBNull.Value, MyCustomerNominee.AutoID)
                                bFieldsChanged = True
                            End If
                            'Percentage
                            If .Item(IntVar).Percentage <> MyCustomerNomineeColl.Item(IntVar).Percentage Then
                                objHist.AddChanges(.Item(IntVar).BranchCode, pBatchID, "CustomerNominee", "Percentage", CStr(MyCustomerNomineeColl.Item(IntVar).Percentage), "Old Percentage: " & CStr(MyCustomerNomineeColl.Item(IntVar).Percentage), CStr(.Item(IntVar).Percentage), "New Percentage: " & .Item(IntVar).Percentage, .Item(IntVar).CustNo, 0, ChangeDate, pCorrOpr, 0, 0, 0, DBNull.Value, MyCustomerNominee.AutoID)
                                bFieldsChanged = True
                            End If
                        End If
                    Else
                        ' The scratch object still holds values from any earlier iteration, so
                        ' every copied field is set again before the insert.
                        MyCustomerNominee.AutoID = .Item(IntVar).AutoID
                        MyCustomerNominee.BranchCode = .Item(IntVar).BranchCode
                        MyCustomerNominee.CustNo = .Item(IntVar).CustNo
                        MyCustomerNominee.BirthDate = .Item(IntVar).BirthDate
                        MyCustomerNominee.Relation = .Item(IntVar).Relation
                        MyCustomerNominee.RelationCode = .Item(IntVar).RelationCode
                        MyCustomerNominee.Name = .Item(IntVar).Name
                        MyCustomerNominee.Percentage = .Item(IntVar).Percentage
                        MyCustomerNominee.Status = .Item(IntVar).Status
                        MyCustomerNominee.NomineeCustNo = .Item(IntVar).NomineeCustNo
                        MyCustomerNominee.InsertUpdateRecord(DataUpdateEnum.Insert)
                        If RecordChanges = True Then
                            ' The working date is fetched here only when history is written,
                            ' whereas the update path always fetches it.
                            ChangeDate = FetchWorkingDate(MyCustomerNominee.BranchCode)
                            ' A new nominee is logged as a single "Auto" entry with "New Record"
                            ' as both the old and the new value, not field by field.
                            objHist.AddChanges(MyCustomerNominee.BranchCode, pBatchID, "CustomerNominee", "Auto", "New Record", "New Nominee:" & MyCustomerNominee.Name, "New Record", "New Nominee:" & MyCustomerNominee.Name, MyCustomerNominee.CustNo, 0, ChangeDate, pCorrOpr, 0, 0, 0, DBNull.Value, MyCustomerNominee.AutoID)
                            bFieldsChanged = True
                        End If
                    End If
                Next IntVar
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, SubName, gModuleName)
        Finally
            MyCustomerNominee = Nothing
            MyCustomerNomineeColl = Nothing
            MyRunNu = Nothing

        End Try
    End Function
End Class
