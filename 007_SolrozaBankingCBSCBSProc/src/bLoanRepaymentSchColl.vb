' Keeps the repayment schedule rows of one account as bLoanRepaymentsSchedule objects in a keyed
' Collection. GetRecords fetches the account's list as a DataTable and rebuilds the collection.
' Each row's serial number is loaded into a fresh MyLoanRepaymentSch object, which Add then moves
' into the collection. Save writes a change-history entry, and Dispose empties the collection.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bLoanRepaymentSchColl
    Inherits BusinessCommon : Implements IEnumerable
    Implements IDisposable
    Private disposed As Boolean = False
    Public dblAcNo As Double
    Public RecordChanges As Boolean
    Private mcolRemarks As Collection
    ''' <summary>
    ''' This name is passed to LANVOVEXError in every Catch block of the class, together with the
    ''' method name.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInsSlabDtlColl"
    ''' <summary>
    ''' Staging object: Add stores whatever this field refers to, then sets it to Nothing.
    ''' </summary>
    Public MyLoanRepaymentSch As bLoanRepaymentsSchedule
    Private mcolLoanRepaymentSch As New Collection
    Public ReadOnly Property Count() As Short
        Get
            Count = mcolLoanRepaymentSch.Count
        End Get
    End Property
    ''' <summary>
    ''' An index past the end does not raise an error; it returns a new empty schedule. For example,
    ''' with 3 items Item(5) gives a blank object.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As bLoanRepaymentsSchedule

        Try
            If Index > mcolLoanRepaymentSch.Count Then
                Item = New bLoanRepaymentsSchedule
            Else
                Item = mcolLoanRepaymentSch.Item(Index)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Removes by 1-based position, so items after it move down one place.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean
        Try
            Call mcolLoanRepaymentSch.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Returns True or rethrows; the key comes from NextFreeKey and is stored as a string.
    ''' </summary>
    Public Function Add() As Boolean

        Dim oItem As bLoanRepaymentsSchedule
        Dim strKey As Short

        Try
            oItem = New bLoanRepaymentsSchedule
            strKey = NextFreeKey(mcolLoanRepaymentSch)
            ' The object created above is replaced, so the item added is the staging
            ' MyLoanRepaymentSch. Callers must call NewLoanRepaymentSch and fill it before Add.
            oItem = MyLoanRepaymentSch
            With oItem
                'Optional variables
                'Optional variables kept as nothing - no data
                mcolLoanRepaymentSch.Add(oItem, CStr(strKey), Nothing, Nothing)

            End With
            ' Clearing the staging field means each Add needs a new staging object.
            MyLoanRepaymentSch = Nothing
            Add = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        Finally
            oItem = Nothing
        End Try

    End Function
    Public Function NewEnum() As Object
        NewEnum = mcolLoanRepaymentSch.GetEnumerator
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mcolLoanRepaymentSch.GetEnumerator
    End Function
    ''' <summary>
    ''' Stores pAcNo in dblAcNo, which Save later uses for its reload. The local MyLoanRepaymentSch
    ''' hides the field and is only used to call GetList.
    ''' </summary>
    Public Sub GetRecords(ByVal pAcNo As Double)

        Dim tDt As DataTable
        Dim MyLoanRepaymentSch As bLoanRepaymentsSchedule
        Try
            MyLoanRepaymentSch = New bLoanRepaymentsSchedule
            dblAcNo = pAcNo
            tDt = MyLoanRepaymentSch.GetList(pAcNo)
            FillCollection(tDt, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        Finally
            MyLoanRepaymentSch = Nothing
            tDt = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' The collection is cleared before the checks, so a Nothing or empty table leaves it empty.
    ''' </summary>
    Private Sub FillCollection(ByRef dt As DataTable, ByVal Acno As Double)
        Dim lngSerialNo As Long
        Dim row As DataRow
        Try
            Call RemoveContents()
            If dt Is Nothing Then Exit Sub
            If dt.Rows.Count = 0 Then Exit Sub
            For Each row In dt.Rows
                ' Column index 3 of the list holds the serial number passed to GetRecord.
                lngSerialNo = row.Item(3)
                Call NewLoanRepaymentSch()
                With MyLoanRepaymentSch
                    ' Rows whose record GetRecord does not return are skipped. Loaded rows get
                    ' Status 2 before being added.
                    If .GetRecord(Acno, lngSerialNo, Nothing) Then
                        MyLoanRepaymentSch.Status = 2
                        Call Me.Add()
                    End If
                End With
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try

    End Sub
    Public Sub RemoveContents()

        Dim lngCtr As Object
        Try
            If mcolLoanRepaymentSch.Count > 0 Then
                ' Deletes from the end so that removing by position never shifts an index still to
                ' be visited. With 3 items it removes 3, then 2, then 1.
                For lngCtr = mcolLoanRepaymentSch.Count To 1 Step -1
                    Call Delete(lngCtr)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try

    End Sub
    Public Sub NewLoanRepaymentSch()
        Try
            MyLoanRepaymentSch = New bLoanRepaymentsSchedule
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewLoanRepaymentSch", g_modName)

        End Try
    End Sub
    ''' <summary>
    ''' Delete mode returns True at once without touching history. Other modes reload a separate
    ''' collection for dblAcNo and then log against the items held here.
    ''' </summary>
    Public Function Save(ByVal UpdateMode As DataUpdateEnum, _
                        ByVal pBrcode As Integer, _
                        ByVal lngUserID As Integer) As Boolean
        Dim mChangeHist As New bChangeHistory
        Dim objNumbers As New bRunningNumbers
        Dim intValueDate As Object
        Dim lngHistoryNo As Integer
        Dim pTableName As String
        Dim lngCtr As Integer
        Dim objRepaymentSch As New bLoanRepaymentsSchedule
        Dim objRepaymentSchColl As New bLoanRepaymentSchColl
        Try
            If UpdateMode = DataUpdateEnum.Delete Then
                Return True
            End If

            pTableName = "LoanRepaymentsSchedule"
            objRepaymentSchColl.GetRecords(dblAcNo)
            intValueDate = FetchWorkingDate(pBrcode)
            If mChangeHist Is Nothing Then
                mChangeHist = New bChangeHistory
            End If
            objNumbers = New bRunningNumbers
            ' One batch number is drawn per call and shared by any history entry written.
            lngHistoryNo = objNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With mcolLoanRepaymentSch
                For lngCtr = 1 To .Count
                    ' Items whose SerialNo is 0 are skipped.
                    If .Item(lngCtr).SerialNo <> 0 Then
                        ' The value date is re-fetched from each item's own branch, replacing the
                        ' pBrcode date.
                        intValueDate = FetchWorkingDate(.Item(lngCtr).BranchCode)
                        If objRepaymentSch.GetRecord(.Item(lngCtr).Acno, .Item(lngCtr).serialNo, Nothing) Then
                            Call mChangeHist.AddChanges(.Item(lngCtr).BranchCode, _
                                                        lngHistoryNo, pTableName, _
                                                        "Amount", "New Record", _
                                                        "New Record", "New Record", _
                                                        "Amount:" & .Item(lngCtr).Amount, _
                                                        .Item(lngCtr).Acno, 0, _
                                                        intValueDate, _
                                                        lngUserID, 0, 0, 0, DBNull.Value, 0, 0, _
                                                        AccountOpeningProcessEnum.Other, Nothing)
                            ' Returns after the first item found in storage, so a call writes at
                            ' most one history entry.
                            Return True
                        End If
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Save", g_modName)
        End Try
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Only the disposing path disposes the staging object. Emptying the collection runs on either
    ''' path, and the disposed flag makes it happen once.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then

                If Not (MyLoanRepaymentSch Is Nothing) Then MyLoanRepaymentSch.Dispose()

            End If
            Me.disposed = True
            RemoveContents()
            MyLoanRepaymentSch = Nothing
        End If
    End Sub
End Class
