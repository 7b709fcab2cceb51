' Keeps the remarks of one account in memory as bRemarks objects and writes them back, with
' optional change logging. GetRecords reads the stored list through bRemarks.GetList and flattens
' it with GetStrings into records split by "|" and fields split by "^". FillCollection then
' rebuilds the collection from that text through Add. Save walks the collection in order,
' inserting remarks whose Auto is zero and updating stored ones that differ, comparing each
' against a parallel collection built by AlignStored. dblAcNo must be set, normally by GetRecords,
' before Save is asked to delete existing rows.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bRemarksColl
    Inherits BusinessCommon
    Implements IDisposable
    Private disposed As Boolean = False

    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bRemarksColl"
    ''' <summary>
    ''' Keyed by the value NextFreeKey returns; positions are 1-based, so Item, Delete and Save's
    ''' loop all count from 1 to Count.
    ''' </summary>
    Private mcolRemarks As New Collection

    ''' <summary>
    ''' Set by GetRecords; dblAcNo is also the account whose stored rows Save deletes when
    ''' mIsDelExisting is True.
    ''' </summary>
    Public dblAcNo As Double, intSrNo As Short
    ''' <summary>
    ''' Written into every change history row Save records.
    ''' </summary>
    Public lngUserID As Integer
    Public strError As String
    ''' <summary>
    ''' When True, Save draws one batch number and logs each insert and each changed field under it;
    ''' Save sets it back to False after a complete run.
    ''' </summary>
    Public RecordChanges As Boolean

    Public ReadOnly Property Count() As Short
        Get
            Count = mcolRemarks.Count
        End Get
    End Property

    Public Sub GetRecords(ByVal pAcNo As Double, Optional ByRef SerialNumber As Object = Nothing)
        Try
            ' SerialNumber is ByRef, so a caller that passed Nothing sees it come back as 0.
            If IsNothing(SerialNumber) = True Then
                SerialNumber = 0
            Else
                SerialNumber = SerialNumber
            End If

            dblAcNo = pAcNo

            ' By this point SerialNumber is never Nothing, so intSrNo takes the serial number used
            ' for the read, 0 when none was passed.
            intSrNo = IIf(IsNothing(SerialNumber) = True, 0, SerialNumber)

            Dim tblRemarksList As String = GetStrings(New bRemarks().GetList(pAcNo, SerialNumber), "^", "|")
            FillCollection(tblRemarksList)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", gModuleName)
        End Try
    End Sub

    Private Sub FillCollection(ByRef strList As String)
        Dim strRecords() As String
        Dim strFields() As String
        Dim intRecordCount As Short
        Dim blnAdded As Boolean

        Try
            ' Clears first, so a reload replaces rather than appends, and an empty list leaves the
            ' collection empty.
            RemoveContents()

            If strList = "" Then
                Exit Sub
            End If

            strRecords = Split(strList, "|")
            ' Each record must carry at least seven fields in the order auto, branch code,
            ' account, remark, remark type, status, deposit number; a shorter record fails on
            ' indexing and surfaces through LANVOVEXError. For example "12^3^1001^Note^2^1^0"
            ' becomes Add("12", 3, 1001, "Note", "2", 1, "0"), and Val turns a blank numeric field
            ' into 0.
            For intRecordCount = 0 To CType(strRecords.GetLength(0) - 1, Short)
                strFields = Split(strRecords(intRecordCount), "^")
                blnAdded = Add(strFields(0), Val(strFields(1)), Val(strFields(2)), strFields(3), strFields(4), Val(strFields(5)), strFields(6))
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", gModuleName)
        End Try
    End Sub

    Public Sub RemoveContents()
        Try
            If mcolRemarks.Count > 0 Then
                Dim intCtr As Integer
                ' Removes from the last position down, since removing by index shifts every later
                ' item one place forward and a forward loop would skip items.
                For intCtr = mcolRemarks.Count To 1 Step -1
                    Delete(CType(intCtr, Short))
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Sub

    Public Function Item(ByRef Index As Object) As bRemarks
        Try
            ' An index past the end yields a fresh blank bRemarks instead of an error; an index
            ' below 1 still reaches the collection and fails there.
            If Index > mcolRemarks.Count Then
                Item = New bRemarks
            Else
                Item = CType(mcolRemarks.Item(Index), bRemarks)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", gModuleName)
        End Try
    End Function

    Public Function Delete(ByVal Index As Short) As Boolean
        Try
            mcolRemarks.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)
        End Try
    End Function

    Public Function Add(ByVal pAuto As Object, ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pRemark As Object, ByVal pRemType As Object, ByVal pStatus As Short, Optional ByRef pDepositNumber As Object = Nothing) As Boolean
        Dim intCount As Short, objRemark As Object

        Try
            intCount = NextFreeKey(mcolRemarks)
            objRemark = New bRemarks

            With objRemark
                ' Val turns a blank or non-numeric auto into 0, which Save treats as a new remark
                ' to insert.
                .auto = Val(pAuto)
                .BranchCode = pBranchCode
                .Acno = pAcNo
                ' A database null leaves Remarks at whatever a new bRemarks starts with.
                If IsDBNull(pRemark) Then
                Else
                    .Remarks = pRemark
                End If
                ' A non-numeric type, such as an empty string, becomes 0.
                .rType = IIf(IsNumeric(pRemType), pRemType, 0)
                .Status = pStatus
                If IsNothing(pDepositNumber) = True Then
                    .DepositNumber = 0
                Else
                    .DepositNumber = Val(pDepositNumber)
                End If
                ' The key is the count plus one, as text, or the next number no remark holds.
                mcolRemarks.Add(objRemark, intCount)
            End With

            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", gModuleName)
        End Try
    End Function

    Public Function Save(ByRef intAddEdit As AcAddEditEnum, Optional ByVal mIsDelExisting As Boolean = False) As Boolean
        Dim objRemark As New bRemarks
        Dim objRemarks As bRemarksColl
        Dim objChangeHistory As New bChangeHistory
        Dim objRunningNumbers As bRunningNumbers
        Dim intRunNo As Integer, intCount As Integer
        Dim tblListToDel As DataTable, objRowToDel As DataRow
        Dim objNewRec As Object

        ' Removes every stored remark of dblAcNo first, so the loop below inserts the whole
        ' collection as the new set.
        If mIsDelExisting Then
            tblListToDel = objRemark.GetList(dblAcNo, 0)
            For Each objRowToDel In tblListToDel.Rows
                objRemark.DeleteRecord(objRowToDel("BranchCode"), objRowToDel("Auto"))
            Next
        End If

        ' The stored remarks to compare against: item i is the stored row of item i in this
        ' collection, read by its Auto.
        objRemarks = AlignStored()

        If RecordChanges Then
            ' One number shared by all change rows of this save, so they can be read back as one
            ' batch.
            intRunNo = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
        End If

        With mcolRemarks
            For intCount = 1 To .Count
                ' A nonzero Auto is an already stored remark, updated only when its remark, type
                ' or status differs. Zero is a new remark, inserted, and so is every remark when
                ' the stored rows were deleted above.
                If .Item(intCount).Auto <> 0 And Not mIsDelExisting Then
                    ' Fetched per item's branch and passed to each change row written for that
                    ' item.
                    objNewRec = FetchWorkingDate(.Item(intCount).BranchCode)

                    ' Loads the stored row into objRemark; its fields are overwritten below only
                    ' when a difference is found.
                    objRemark.GetRecord(.Item(intCount).BranchCode, .Item(intCount).Auto)

                    ' Each item is compared with its own stored row.
                    If .Item(intCount).Remarks <> objRemarks.Item(intCount).Remarks Or .Item(intCount).rType <> objRemarks.Item(intCount).rType Or .Item(intCount).Status <> objRemarks.Item(intCount).Status Then

                        objRemark.Auto = .Item(intCount).Auto
                        objRemark.BranchCode = .Item(intCount).BranchCode
                        objRemark.Acno = .Item(intCount).Acno
                        objRemark.DepositNumber = .Item(intCount).DepositNumber
                        objRemark.Remarks = .Item(intCount).Remarks
                        objRemark.rType = .Item(intCount).rType
                        objRemark.Status = .Item(intCount).Status
                        objRemark.InsertUpdateRecord(DataUpdateEnum.InsertUpdate)

                        ' Each differing field gets its own row. For example, stored remark "Old",
                        ' type 2, status 1 against item "New", type 2, status 1 differs only in
                        ' Remarks, so the row is written and only the Remarks change is logged.
                        If RecordChanges Then
                            If .Item(intCount).Remarks <> objRemarks.mcolRemarks.Item(intCount).Remarks Then
                                objChangeHistory.AddChanges(.Item(intCount).BranchCode, intRunNo, "Remarks", "Remarks", objRemarks.mcolRemarks.Item(intCount).Remarks, "Old Remarks : " & objRemarks.mcolRemarks.Item(intCount).Remarks, .Item(intCount).Remarks, "New Remarks : " & .Item(intCount).Remarks, .Item(intCount).Acno, 0, objNewRec, lngUserID, , , , , objRemark.Auto)
                            End If

                            If .Item(intCount).rType <> objRemarks.mcolRemarks.Item(intCount).rType Then
                                objChangeHistory.AddChanges(.Item(intCount).BranchCode, intRunNo, "Remarks", "Type", objRemarks.mcolRemarks.Item(intCount).rType, "Old Remark Type : " & gStatisticsDescr(Enums.iEnumClass.spStatictics.spstRemtype, objRemarks.mcolRemarks.Item(intCount).rType), .Item(intCount).rType, "New Remark Type : " & gStatisticsDescr(Enums.iEnumClass.spStatictics.spstRemtype, .Item(intCount).rType), .Item(intCount).Acno, 0, objNewRec, lngUserID, , , , , objRemark.Auto)
                            End If

                            If .Item(intCount).Status <> objRemarks.mcolRemarks.Item(intCount).Status Then
                                objChangeHistory.AddChanges(.Item(intCount).BranchCode, intRunNo, "Remarks", "Status", objRemarks.mcolRemarks.Item(intCount).Status, "Old Status : " & objRemarks.mcolRemarks.Item(intCount).Status, .Item(intCount).Status, "New Status : " & .Item(intCount).Status, .Item(intCount).Acno, 0, objNewRec, lngUserID, , , , , objRemark.Auto)
                            End If
                        End If
                    End If
                Else
                    objNewRec = FetchWorkingDate(.Item(intCount).BranchCode)

                    ' Auto is reset because objRemark still holds the values of the previous item
                    ' in the loop.
                    objRemark.Auto = 0
                    objRemark.BranchCode = .Item(intCount).BranchCode
                    objRemark.Acno = .Item(intCount).Acno
                    objRemark.DepositNumber = .Item(intCount).DepositNumber
                    objRemark.Remarks = .Item(intCount).Remarks
                    objRemark.rType = .Item(intCount).rType
                    objRemark.Status = .Item(intCount).Status
                    objRemark.InsertUpdateRecord(DataUpdateEnum.Insert)

                    If RecordChanges Then
                        ' A new row is logged once, under the Status field, with the remark text
                        ' in the new description.
                        objChangeHistory.AddChanges(.Item(intCount).BranchCode, intRunNo, "Remarks", "Status", "New Record", "New Record", "New Record", "Remarks:" & objRemark.Remarks, .Item(intCount).Acno, 0, objNewRec, lngUserID, , , , , objRemark.Auto)
                    End If
                End If
            Next
        End With
        Save = True
        RecordChanges = False

        objRemark = Nothing
        objRemarks = Nothing
        objChangeHistory = Nothing
        objRunningNumbers = Nothing
    End Function

    ''' <summary>
    ''' The stored row of each remark, in this collection's order, read by its Auto. A remark
    ''' without an Auto gets a blank object.
    ''' </summary>
    Private Function AlignStored() As bRemarksColl
        Dim aligned As New bRemarksColl
        Dim i As Short
        Dim objStored As bRemarks
        For i = 1 To Me.Count
            objStored = New bRemarks
            ' Adding without a key keeps position i of the result matched to position i here,
            ' which Save's item-by-item comparison relies on.
            If Item(i).Auto <> 0 Then objStored.GetRecord(Item(i).BranchCode, Item(i).Auto)
            aligned.mcolRemarks.Add(objStored)
        Next
        Return aligned
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(disposing As Boolean)
        If Not Me.disposed Then
            ' The flag makes a second Dispose call do nothing; only the in-memory collection is
            ' cleared, and no stored row is touched.
            Me.disposed = True
            Me.RemoveContents()
        End If
    End Sub
End Class
