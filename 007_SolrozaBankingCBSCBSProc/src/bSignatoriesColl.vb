Option Strict Off
Option Explicit On

Imports iCBSData.DataLayer
Imports iCBSData.DataLayer.GenericMethods
Imports system.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Holds the signatories of one account in a 1-based Collection and writes them back through
''' bSignatories. Each item is keyed by its position at the time it was added, or by the next
''' unused number when that key is still held.
''' </summary>
Public Class bSignatoriesColl
    Inherits BusinessCommon
    Implements IDisposable
    Private disposed As Boolean

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc. bSignatoriesColl"
    Dim mcolSignatories As New Collection

    Public dblAcNo As Double
    Public intSrNo As Short

    Public lngUserID As Integer '06-Aug-2008
    Public strError As String   '18-Nov-2008
    Public RecordChanges As Boolean
    Public pBatchID As Integer
    Public objHist As bChangeHistory

    Private rsMain As DataTable
    Private dr As DataRow

    Public ReadOnly Property Count() As Short
        Get
            Return (mcolSignatories.Count())
        End Get
    End Property

    Private Sub FillProperties()
        Try
            ' Raises an error, wrapped by LANVOVEXError, when rsMain is Nothing or has no rows.
            dr = rsMain.Rows(0)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()

        Try
            ' Raises an error, wrapped by LANVOVEXError, when rsMain is Nothing or has no rows.
            dr = rsMain.Rows(0)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ' Start
    'Syntax: objSigColl.GetRecords(pAcNo)
    '
    'Parameters:    pAcNo: Account Number for which records are to be accessed
    ' 
    'How it Works:
    '   This function simply calls collection object's getrecords which
    '   takes care of filling the collection

    Public Sub GetRecords(ByRef pAcNo As Double, Optional ByRef SerialNumber As Object = Nothing)


        Dim objSig As New bSignatories
        Dim dt As DataTable = New DataTable
        Dim intNewNumber As Short
        Try
            ' When omitted, SerialNumber is set to 0. Because it is ByRef, the caller's variable
            ' can receive this 0.
            If IsNothing(SerialNumber) = True Then
                SerialNumber = 0
            Else
                SerialNumber = SerialNumber
            End If

            ' GetList receives intNewNumber, which is still 0 at this point.
            dt = New bSignatories().GetList(pAcNo, intNewNumber)
            FillCollection(dt)
            objSig = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", gModuleName)
        End Try

    End Sub

    ' Start
    'Syntax: FillCollection(dt)
    '
    'Parameters:    dt:- Datatable for which records are to be accessed
    ' 
    'How it Works:
    '   This function adds each row of the datatable to the collection
    Private Sub FillCollection(ByRef dt As DataTable)
        Try
            ' An empty table leaves the collection unchanged.
            If dt.Rows.Count = 0 Then Return
            If dt.Rows.Count > 0 Then
                For iCounter As Integer = 0 To dt.Rows.Count - 1
                    ' Rows whose first column (the auto id) is blank are skipped. Column 9
                    ' supplies the effective date and column 8 the deposit number, the reverse of
                    ' their order in the Add parameters.
                    If Trim(dt.Rows(iCounter)(0) & "") <> "" Then
                        'Adding records from database to collection.

                        Add(dt.Rows(iCounter)(0), Val(dt.Rows(iCounter)(1)), Val(dt.Rows(iCounter)(2)), IIf(IsDBNull(dt.Rows(iCounter)(3)) = True, "", dt.Rows(iCounter)(3)), IIf(IsDBNull(dt.Rows(iCounter)(4)) = True, "", dt.Rows(iCounter)(4)), IIf(IsDBNull(dt.Rows(iCounter)(5)) = True, 0, dt.Rows(iCounter)(5)), dt.Rows(iCounter)(6), IIf(IsDBNull(dt.Rows(iCounter)(7)) = True, 0, dt.Rows(iCounter)(7)), dt.Rows(iCounter)(9), IIf(IsDBNull(dt.Rows(iCounter)(8)) = True, 0, dt.Rows(iCounter)(8)), Val(dt.Rows(iCounter)("CustNo").ToString))
                    End If
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", gModuleName)
        End Try
    End Sub


    ' Start
    'Syntax: objSigCol.RemoveContents()
    '
    'Parameters:    None
    ' 
    'How it Works:
    '   This function releases all the objects by calling
    '   collection object's delete method
    Public Sub RemoveContents()

        Dim iCount As Object

        Try
            'Check if colleciton is empty
            If mcolSignatories Is Nothing Then Exit Sub
            If mcolSignatories.Count > 0 Then
                'Deleting each member of the collection
                For iCount = mcolSignatories.Count To 1 Step -1
                    Delete(iCount)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Sub

    ' Start
    'Syntax: objSigCol.Item(intIndex)
    '
    'Parameters:    intIndex: Index in the collection
    ' 
    'How it Works:
    '   This function returns object reference of the required object
    Public Function Item(ByRef Index As Object) As bSignatories
        Try
            ' An index past the end returns a new, empty bSignatories instead of raising an error.
            If Index > (mcolSignatories.Count) Then
                Return New bSignatories
            End If

            Return mcolSignatories.Item(Index)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", gModuleName)
        End Try
    End Function

    ' Start
    'Syntax: objSigColl.Delete(Index)/ objSigColl.Remove(Index)
    '
    'Parameters:  Index: Index of the object to be removed
    ' 
    'How it Works:
    '   This function removes and object from the collection 
    Public Function Delete(ByVal Index As Short) As Boolean
        Try
            ' Removing by position shifts the later items forward by one.
            mcolSignatories.Remove(Index)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)
        End Try
    End Function

    ' Start
    'Syntax: objSigColl.Add(...)
    '
    'Parameters:Each field of the object
    ' 
    'How it Works:
    '   This function creates a new object, assigns the properties
    '   and then adds it to the collection
    Public Function Add(ByVal pAuto As Object, ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pName As Object, ByVal pDesignation As Object, ByVal pLimit As Object, ByVal pExpDate As Object, ByVal pStatus As Short, ByRef pEffDate As Object, Optional ByRef pDepositNumber As Object = Nothing, Optional ByVal pCustNo As Integer = 0) As Boolean

        Dim Index As Short

        Dim objSignatories As bSignatories

        Try
            'Checking index
            Index = NextFreeKey(mcolSignatories)

            'Creating a new object
            objSignatories = New bSignatories

            With objSignatories
                .AutoID = Val(pAuto & "")
                .BranchCode = pBranchCode
                .Acno = pAcNo
                .Name = pName & ""
                .Designation = pDesignation & ""
                ' A DBNull limit becomes 0. Any other value goes through Val, so text that is not
                ' numeric also gives 0.
                .Limit = IIf(IsDBNull(pLimit) = True, 0, Val(pLimit & ""))
                .ExpiryDate = pExpDate
                .Status = pStatus
                .EffectiveDate = pEffDate
                .CustNo = pCustNo
                If IsNothing(pDepositNumber) Then
                    .DepositNumber = 0
                Else
                    .DepositNumber = Val(pDepositNumber & "")

                End If

            End With
            ' Each Add overwrites dblAcNo and intSrNo, so Save works on the account of the last
            ' item added. intSrNo is 0 when no deposit number was given.
            dblAcNo = pAcNo
            intSrNo = IIf(IsNothing(pDepositNumber) = True, 0, Val(pDepositNumber & ""))


            ' The key is the item's 1-based position, for example "3" for the third item added,
            ' or the next number no item holds.
            mcolSignatories.Add(objSignatories, CStr(Index))
            objSignatories = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", gModuleName)
        End Try
    End Function

    Public Function Save(ByRef intAddEdit As EnumClass.AcAddEditEnum, Optional ByVal mIsDelExisting As Boolean = False) As Boolean
        Dim mWorkingDate
        Dim intSigI As Object
        Dim mColl As bSignatoriesColl
        Dim bNo As bRunningNumbers
        Dim objSig As bSignatories
        Dim rsTemp As DataTable
        Dim dr As DataRow
        Try
            mWorkingDate = ""
            objSig = New bSignatories
            bNo = New bRunningNumbers

            ' Loads the rows as they are stored now, before any deletion below. Item i of this
            ' copy is the stored row of item i in mcolSignatories, read by its AutoID.
            mColl = AlignStored()
            ' With mIsDelExisting, every stored row for dblAcNo is deleted first. The comparison
            ' copy was already loaded above, so it still holds the deleted rows.
            If (mIsDelExisting) Then
                rsTemp = objSig.GetList(dblAcNo)
                For Each dr In rsTemp.Rows
                    objSig.DeleteRecord(dr("BranchCode"), dr("Auto"))
                Next
            End If

            With mcolSignatories
                For intSigI = 1 To .Count
                    ' AutoID 0 marks an item that has no database row yet and goes to the insert
                    ' branch. Any other value is an existing row, which is updated only when a
                    ' compared field differs, unless the stored rows were deleted above, when
                    ' every item is inserted.
                    If .Item(intSigI).AutoID <> 0 And Not mIsDelExisting Then
                        ' The working date is read per item from that item's branch and is only
                        ' used in the history entries.
                        mWorkingDate = FetchWorkingDate(.Item(intSigI).BranchCode)
                        objSig.GetRecord(.Item(intSigI).BranchCode, .Item(intSigI).AutoID)
                        ' Only these six fields decide whether a row is rewritten. A change to
                        ' EffectiveDate or DepositNumber alone causes no update and no history
                        ' entry.
                        If .Item(intSigI).Name <> mColl.Item(intSigI).Name Or _
                        .Item(intSigI).Designation <> mColl.Item(intSigI).Designation Or _
                        .Item(intSigI).Limit <> mColl.Item(intSigI).Limit Or _
                        .Item(intSigI).ExpiryDate.ToString <> mColl.Item(intSigI).ExpiryDate.ToString Or _
                        .Item(intSigI).Status <> mColl.Item(intSigI).Status Or _
                        .Item(intSigI).custNo <> mColl.Item(intSigI).CustNo Then
                            objSig.AutoID = .Item(intSigI).AutoID
                            objSig.BranchCode = .Item(intSigI).BranchCode
                            objSig.Acno = .Item(intSigI).Acno
                            objSig.DepositNumber = .Item(intSigI).DepositNumber
                            objSig.Name = .Item(intSigI).Name
                            objSig.Designation = .Item(intSigI).Designation
                            objSig.Limit = .Item(intSigI).Limit
                            objSig.ExpiryDate = .Item(intSigI).ExpiryDate
                            objSig.Status = .Item(intSigI).Status
                            objSig.EffectiveDate = .Item(intSigI).EffectiveDate
                            objSig.CustNo = .Item(intSigI).CustNo
                            ' objSig is reused for every item, so each field is set again before
                            ' each write.
                            objSig.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            If RecordChanges Then

                                If .Item(intSigI).Name <> mColl.Item(intSigI).Name Then

                                    objHist.AddChanges(.Item(intSigI).BranchCode, pBatchID, "Signatories", "Name", mColl.Item(intSigI).Name, "Old Name : " & mColl.Item(intSigI).Name, .Item(intSigI).Name, "New Name : " & .Item(intSigI).Name, .Item(intSigI).Acno, 0, mWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, objSig.AutoID, 0, EnumClass.AccountOpeningProcessEnum.CurrentAccount)
                                End If
                                If .Item(intSigI).Designation <> mColl.Item(intSigI).Designation Then

                                    objHist.AddChanges(.Item(intSigI).BranchCode, pBatchID, "Signatories", "Designation", mColl.Item(intSigI).Designation, "Old Designation : " & mColl.Item(intSigI).Designation, .Item(intSigI).Designation, "New Designation : " & .Item(intSigI).Designation, .Item(intSigI).Acno, 0, mWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, objSig.AutoID, 0, EnumClass.AccountOpeningProcessEnum.CurrentAccount)
                                End If
                                If .Item(intSigI).Limit <> mColl.Item(intSigI).Limit Then

                                    objHist.AddChanges(.Item(intSigI).BranchCode, pBatchID, "Signatories", "Limit", mColl.Item(intSigI).Limit, "Old Limit : " & mColl.Item(intSigI).Limit, .Item(intSigI).Limit, "New Limit : " & .Item(intSigI).Limit, .Item(intSigI).Acno, 0, mWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, objSig.AutoID, 0, EnumClass.AccountOpeningProcessEnum.CurrentAccount)
                                End If
                                If .Item(intSigI).ExpiryDate.ToString <> mColl.Item(intSigI).ExpiryDate.ToString Then
                                    ' An expiry change is recorded only when the old expiry date
                                    ' was not empty, so setting a first expiry date leaves no
                                    ' history entry.
                                    If mColl.Item(intSigI).ExpiryDate.ToString <> "" Then
                                        objHist.AddChanges(.Item(intSigI).BranchCode, pBatchID, "Signatories", "ExpiryDate", Support.Format(mColl.Item(intSigI).ExpiryDate, "dd-MMM-YYYY"), "Old ExpiryDate : " & mColl.Item(intSigI).ExpiryDate, Support.Format(.Item(intSigI).ExpiryDate, "dd-MMM-YYYY"), "New ExpiryDate : " & .Item(intSigI).ExpiryDate, .Item(intSigI).Acno, 0, mWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, objSig.AutoID, 0, EnumClass.AccountOpeningProcessEnum.CurrentAccount)
                                    End If
                                End If
                                If .Item(intSigI).Status <> mColl.Item(intSigI).Status Then

                                    objHist.AddChanges(.Item(intSigI).BranchCode, pBatchID, "Signatories", "Status", mColl.Item(intSigI).Status, "Old Status : " & mColl.Item(intSigI).Status, .Item(intSigI).Status, "New Status : " & .Item(intSigI).Status, .Item(intSigI).Acno, 0, mWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, objSig.AutoID, 0, EnumClass.AccountOpeningProcessEnum.CurrentAccount)
                                End If
                                ' tracks changes in the CustNo field for a newly added joint holder
                                If .Item(intSigI).custno <> mColl.Item(intSigI).CustNo Then

                                    objHist.AddChanges(.Item(intSigI).BranchCode, pBatchID, "Signatories", "CustNo", mColl.Item(intSigI).CustNo, "Old CustNo : " & mColl.Item(intSigI).CustNo, .Item(intSigI).CustNo, "New CustNo : " & .Item(intSigI).CustNo, .Item(intSigI).Acno, 0, mWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, objSig.AutoID, 0, EnumClass.AccountOpeningProcessEnum.CurrentAccount)
                                End If

                            End If
                        End If
                    Else
                        mWorkingDate = FetchWorkingDate(.Item(intSigI).BranchCode)
                        objSig.AutoID = 0
                        objSig.BranchCode = .Item(intSigI).BranchCode
                        objSig.Acno = .Item(intSigI).Acno
                        objSig.DepositNumber = .Item(intSigI).DepositNumber
                        objSig.Name = .Item(intSigI).Name
                        objSig.Designation = .Item(intSigI).Designation
                        objSig.Limit = .Item(intSigI).Limit
                        objSig.ExpiryDate = .Item(intSigI).ExpiryDate
                        objSig.EffectiveDate = .Item(intSigI).EffectiveDate
                        objSig.Status = .Item(intSigI).Status
                        objSig.CustNo = .Item(intSigI).CustNo
                        objSig.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                        If RecordChanges Then
                            ' A new row is recorded as a single entry holding the name and limit,
                            ' not one entry per field.
                            objHist.AddChanges(.Item(intSigI).BranchCode, pBatchID, "Signatories", "Auto", "New Record", "New Record", "New Record", "Name:" & .Item(intSigI).Name & " - Limit:" & .Item(intSigI).Limit, .Item(intSigI).Acno, 0, mWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, objSig.AutoID, 0, EnumClass.AccountOpeningProcessEnum.CurrentAccount)
                        End If

                    End If
                Next intSigI
            End With

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Save", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The stored row of each item, in this collection's order, read by its AutoID. An item
    ''' without an AutoID gets a blank object.
    ''' </summary>
    Private Function AlignStored() As bSignatoriesColl
        Dim aligned As New bSignatoriesColl
        Dim i As Short
        Dim objStored As bSignatories
        For i = 1 To Me.Count
            objStored = New bSignatories
            If Item(i).AutoID <> 0 Then objStored.GetRecord(Item(i).BranchCode, Item(i).AutoID)
            aligned.mcolSignatories.Add(objStored)
        Next
        Return aligned
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag makes a second Dispose call do nothing, so the collection is emptied only
    ''' once.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Me.disposed = False Then
            Me.disposed = True
            RemoveContents()
        End If
    End Sub
End Class
