Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Utils.FilterCollection

''' <summary>
''' Holds the remarks of one customer in a 1-based Collection. Save compares each item with the item
''' at the same position in a fresh copy from the database.
''' </summary>
Public Class bCustomerRemarksColl
    Inherits BusinessCommon
    ''
    ' Customer Remarks collection management

    'Define the Module Name
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerRemarksColl"

    Private mcolRemarks As Collection

    Public lgCustNo As Integer
    Public lngUserID As Integer
    Public pBatchID As Integer

    Public strError As String

    Public RecordChanges As Boolean
    Public bFieldsChanged As Boolean
    Public objHist As bChangeHistory

    Public ReadOnly Property Count() As Short
        Get

            Count = mcolRemarks.Count

        End Get

    End Property

    ''' <summary>
    ''' An index past the end returns a blank remark with AutoID 0 instead of throwing. Save relies
    ''' on this when the fresh copy has fewer items.
    ''' </summary>
    Public Function Item(ByRef Index As Object) As bCustomerRemarks

        'used when referencing an element in the collection
        'vntIndexKey contains either the Index or Key to the collection,
        'this is why it is declared as a Variant
        'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
        If Index > mcolRemarks.Count Then Item = New bCustomerRemarks : Exit Function

        Item = CType(mcolRemarks.Item(Index), bCustomerRemarks)
    End Function

    Public Function Delete(ByVal Index As Short) As Boolean
        mcolRemarks.Remove(Index)
        Delete = True
    End Function

    ''' <summary>
    ''' Each item is keyed by its 1-based position at the time it is added, stored as a string;
    ''' a key already held is skipped for the next free number.
    ''' </summary>
    Public Function Add(ByVal pAuto As Object, ByVal pBranchCode As Integer, ByVal pCustNo As Integer, ByVal pRemark As Object, ByVal pRemType As Object, ByVal pStatus As Short) As Boolean
        Dim objTemp As bCustomerRemarks
        Dim xCount As Short

        xCount = NextFreeKey(mcolRemarks)

        Try
            objTemp = New bCustomerRemarks

            With objTemp
                .AutoID = pAuto
                .BranchCode = pBranchCode
                .CustNo = pCustNo
                .Remarks = pRemark
                ' A RemType that is not numeric, including null, becomes 0.
                .RemType = IIf(IsNumeric(pRemType), pRemType, 0)
                .Status = pStatus
            End With

            'Add the record into the collection
            mcolRemarks.Add(objTemp, CStr(xCount))

            Add = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", gModuleName)
        Finally
            objTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Also sets lgCustNo, which Save uses both to reload the remarks and to write every remark.
    ''' </summary>
    Public Sub GetRecords(ByVal pCustNo As Integer)
        'Purpose : This proc is used to get record set from
        'the data layer in the form of disconnected recordset
        'Assign it to the primary recordset and then call FillCollection
        'to fill the visual basic collection

        Dim rsTemp As DataTable
        Dim clsCust As bCustomerRemarks

        Try
            rsTemp = New DataTable

            lgCustNo = pCustNo

            clsCust = New CBSProc.bCustomerRemarks
            rsTemp = clsCust.GetList(pCustNo)

            'Fill the record into the collection
            FillCollection(rsTemp)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", gModuleName)
        Finally
            clsCust = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Clears the collection first, so an empty table leaves it empty. Columns are read by
    ''' position, in the same order as Add's parameters.
    ''' </summary>
    Private Sub FillCollection(ByRef dt As DataTable)
        'Purpose : To fill the collection of customer remarks from the resultset
        'This proc is private so that a pure logical collection proc can be constructed at the middle tier
        'so that consumers should not fill the collection columnwise from a flat recordset

        Dim xTemp As Boolean
        Dim xDataRow As DataRow

        Try
            RemoveContents()

            If dt.Rows.Count = 0 Then Exit Sub

            For Each xDataRow In dt.Rows
                xTemp = Add(xDataRow(0), xDataRow(1), xDataRow(2), xDataRow(3), xDataRow(4), xDataRow(5))
            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", gModuleName)
        End Try
    End Sub

    Public Sub RemoveContents()

        Dim xCount As Object

        Try
            'First remove all the items from the collection
            If Not (mcolRemarks.Count = 0) Then
                ' Removes from the end so that the positions still to be removed do not shift.
                For xCount = mcolRemarks.Count To 1 Step -1
                    Delete(xCount)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Items are paired with the database copy by position. Existing remarks must therefore keep
    ''' the order GetList returned them in, with new ones placed after them. Records are written
    ''' whether or not RecordChanges is set; that flag only controls the history entries.
    ''' </summary>
    Public Function Save(ByRef intAddEdit As AcAddEditEnum) As Boolean
        Dim xCount As Object
        Dim objMainRemarks As bCustomerRemarksColl
        Dim objActiveRemarks As bCustomerRemarks
        Dim dtEffective As Object
        Dim objRun As bRunningNumbers

        Try

            objActiveRemarks = New bCustomerRemarks

            If objHist Is Nothing Then objHist = New bChangeHistory

            objRun = New bRunningNumbers

            objMainRemarks = New bCustomerRemarksColl
            objMainRemarks.GetRecords(lgCustNo)

            ' One batch number is shared by all history entries of this save. A nonzero pBatchID
            ' is kept, so later saves reuse it until it is reset to 0.
            If pBatchID = 0 Then pBatchID = objRun.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            bFieldsChanged = False

            With mcolRemarks
                For xCount = 1 To .Count
                    ' An AutoID of 0 marks a remark not yet in the database, which is inserted in
                    ' the Else branch.
                    If .Item(xCount).AutoID <> 0 Then
                        dtEffective = FetchWorkingDate(.Item(xCount).BranchCode)

                        'check if there is any changes to the record
                        objActiveRemarks.GetRecord(.Item(xCount).AutoID)
                        ' Only Remarks, RemType and Status are compared, so a change to BranchCode
                        ' alone is not saved.
                        If .Item(xCount).Remarks <> objMainRemarks.Item(xCount).Remarks _
                                Or .Item(xCount).RemType <> objMainRemarks.Item(xCount).RemType _
                                Or .Item(xCount).Status <> objMainRemarks.Item(xCount).Status Then
                            bFieldsChanged = True

                            objActiveRemarks.AutoID = .Item(xCount).AutoID
                            objActiveRemarks.BranchCode = .Item(xCount).BranchCode
                            ' CustNo is always taken from lgCustNo, not from the item.
                            objActiveRemarks.CustNo = lgCustNo
                            objActiveRemarks.Remarks = .Item(xCount).Remarks
                            objActiveRemarks.RemType = .Item(xCount).RemType
                            objActiveRemarks.Status = .Item(xCount).Status
                            objActiveRemarks.InsertUpdateRecord(DataUpdateEnum.Update)

                            If RecordChanges Then
                                'Check the field changes and insert the records 
                                If .Item(xCount).Remarks <> objMainRemarks.Item(xCount).Remarks Then
                                    objHist.AddChanges(.Item(xCount).BranchCode, pBatchID, "CustomerRemarks", "Remarks", objMainRemarks.Item(xCount).Remarks, "Old Remarks : " & objMainRemarks.Item(xCount).Remarks, .Item(xCount).Remarks, "New Remarks : " & .Item(xCount).Remarks, lgCustNo, 0, dtEffective, lngUserID, 0, 0, 0, DBNull.Value, objActiveRemarks.AutoID, 0, Nothing, Nothing)
                                End If

                                If .Item(xCount).RemType <> objMainRemarks.Item(xCount).RemType Then
                                    objHist.AddChanges(.Item(xCount).BranchCode, pBatchID, "CustomerRemarks", "RemType", objMainRemarks.Item(xCount).RemType, "Old Remark Type : " & gStatisticsDescr(Enums.iEnumClass.spStatictics.RemarkTypes, objMainRemarks.Item(xCount).RemType), .Item(xCount).RemType, "New Remark Type : " & gStatisticsDescr(Enums.iEnumClass.spStatictics.RemarkTypes, .Item(xCount).RemType), lgCustNo, 0, dtEffective, lngUserID, 0, 0, 0, DBNull.Value, objActiveRemarks.AutoID, 0, Nothing, Nothing)
                                End If

                                If .Item(xCount).Status <> objMainRemarks.Item(xCount).Status Then
                                    objHist.AddChanges(.Item(xCount).BranchCode, pBatchID, "CustomerRemarks", "Status", objMainRemarks.Item(xCount).Status, "Old Status : " & objMainRemarks.Item(xCount).Status, .Item(xCount).Status, "New Status : " & .Item(xCount).Status, lgCustNo, 0, dtEffective, lngUserID, 0, 0, 0, DBNull.Value, objActiveRemarks.AutoID, 0, Nothing, Nothing)
                                End If
                            End If
                        End If

                    Else
                        objActiveRemarks.AutoID = 0
                        objActiveRemarks.BranchCode = .Item(xCount).BranchCode
                        objActiveRemarks.CustNo = lgCustNo
                        objActiveRemarks.Remarks = .Item(xCount).Remarks
                        objActiveRemarks.RemType = .Item(xCount).RemType
                        objActiveRemarks.Status = .Item(xCount).Status
                        objActiveRemarks.InsertUpdateRecord(DataUpdateEnum.Insert)

                        If RecordChanges Then
                            dtEffective = FetchWorkingDate(objActiveRemarks.BranchCode)
                            ' "New Record" as the old value is the marker ReverseRemarksDetails
                            ' looks for to undo an insert. For an insert, bFieldsChanged is set
                            ' only when history is kept.
                            objHist.AddChanges(.Item(xCount).BranchCode, pBatchID, "CustomerRemarks", "Remarks", "New Record", "New Remarks:" & objActiveRemarks.Remarks, "New Record", "New Remarks:" & objActiveRemarks.Remarks, lgCustNo, 0, dtEffective, lngUserID, 0, 0, 0, DBNull.Value, objActiveRemarks.AutoID, 0, Nothing, Nothing)
                            bFieldsChanged = True
                        End If
                    End If
                Next
            End With

            Save = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Save", gModuleName)
        Finally
            objActiveRemarks = Nothing
            objMainRemarks = Nothing
            objRun = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Every other member expects mcolRemarks to exist.
    ''' </summary>
    Public Sub New()
        mcolRemarks = New Collection
    End Sub
End Class
