' Holds the joint account holders of one account as an in-memory list of bJointNames items, loads
' them for an account and serial number, checks them and writes changes back. GetRecords stores
' the account number and serial on the instance and refills the list through FillCollection and
' Add. IsValid and Save later reuse those stored numbers, so GetRecords (or setting dblAcNo and
' intSrNo) must come first. Save runs IsValid and reloads the stored rows into a second instance
' to compare against. It then updates changed rows and inserts rows without an Auto_Renamed value,
' and when RecordChanges is set it writes change history under one batch number. Errors in each
' method are rethrown through LANVOVEXError with the method name.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Public Class bJointNamesColl
    Inherits BusinessCommon
    Implements IEnumerable, IDisposable
    Private disposed As Boolean
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bJointNamesColl"
    ''' <summary>
    ''' Visual Basic Collection, 1-based, holding bJointNames items under unique string keys.
    ''' </summary>
    Dim mcolJointNames As New Collection
    ''' <summary>
    ''' Account number and serial used by IsValid and Save; GetRecords sets them.
    ''' </summary>
    Public dblAcNo As Double
    Public intSrNo As Int16
    ''' <summary>
    ''' Holds the message for the first check that failed in IsValid.
    ''' </summary>
    Public strError As String
    Public lngUserID As Integer
    ''' <summary>
    ''' When True, Save fetches a change-history batch number and writes one history entry per
    ''' inserted or changed holder; Save sets it back to False after a successful run.
    ''' </summary>
    Public RecordChanges As Boolean
    Public bDataChanged As Boolean
    Public ReadOnly Property Count() As Int16
        Get
            Count = mcolJointNames.Count()
        End Get

    End Property
    Public Function Item(ByRef Index As Object) As bJointNames
        Try
            ' An index above Count yields a fresh, empty bJointNames instead of an error, e.g.
            ' Item(3) on a two-holder list; an index of 0 or below still reaches the collection
            ' and its error is rethrown.
            If Index > mcolJointNames.Count() Then
                Item = New bJointNames
            Else
                Item = CType(mcolJointNames.Item(Index), bJointNames)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Removes by 1-based position, because the Int16 index is not a string key; the function
    ''' returns True or throws, never False.
    ''' </summary>
    Public Function Delete(ByVal Index As Int16) As Boolean
        Try
            Call mcolJointNames.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Builds one bJointNames from the raw values and appends it. pAuto and pName are converted
    ''' here, so a value that cannot become an Integer or String makes the call throw. Returns True
    ''' or throws.
    ''' </summary>
    Public Function Add(ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pName As Object, _
                     ByVal pBirthDate As Object, ByVal pAuto As Object, ByVal pCustNo As Integer, _
                     ByVal pStatus As Int16, _
                     Optional ByRef pDepositNumber As Object = Nothing) As Boolean
        Try
            ' The key is Count + 1, e.g. "3" when two holders are held. After a middle item is
            ' deleted, a key still in use is skipped for the next free number.
            Dim intMaxNo As Int16 = CType(NextFreeKey(mcolJointNames), Int16)
            Dim objJN As bJointNames
            objJN = New bJointNames
            With objJN
                .AcNo = pAcNo
                .Auto_Renamed = CType(pAuto, Integer)
                .BirthDate = pBirthDate
                .BranchCode = pBranchCode
                .Name = CStr(pName)
                .CustNo = pCustNo
                .Status = pStatus
                ' A missing deposit number is stored as 0; otherwise CShort converts it, and a
                ' value outside the Int16 range raises an overflow that is rethrown.
                If IsNothing(pDepositNumber) Then
                    .DepositNumber = 0
                Else
                    .DepositNumber = CShort(pDepositNumber)
                End If
                ' The key only keeps entries unique in the collection; the code in this class
                ' reads items by position.
                mcolJointNames.Add(objJN, CStr(intMaxNo))
            End With
            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Both enumerators come straight from the inner collection, so For Each over this object, as
    ''' in FindStored, walks the holders in insertion order.
    ''' </summary>
    Public Function NewEnum() As Object
        NewEnum = mcolJointNames.GetEnumerator
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mcolJointNames.GetEnumerator
    End Function
    ''' <summary>
    ''' A missing SerialNumber means serial 0. The account and serial are kept on the instance
    ''' before loading so that IsValid and Save later target the same account.
    ''' </summary>
    Public Sub GetRecords(ByVal pAcNo As Double, Optional ByRef SerialNumber As Object = Nothing)
        Try
            Dim dt As DataTable
            Dim intsrno As Int16
            If IsNothing(SerialNumber) Then
                intsrno = 0
            Else
                intsrno = CShort(SerialNumber)
            End If
            Me.dblAcNo = pAcNo
            Me.intSrNo = CShort(IIf(IsNothing(SerialNumber), 0, SerialNumber))
            With New bJointNames
                dt = .GetList(pAcNo, intsrno)
                Call FillCollection(dt)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the whole list with the rows of dt. DBNull in the numeric columns, Auto and
    ''' DepositNumber becomes 0, while BirthDate is passed through as read. A null or empty table
    ''' leaves the list empty.
    ''' </summary>
    Private Sub FillCollection(ByRef dt As DataTable)
        Try
            Dim row As DataRow
            Dim intRetVal As Boolean
            ' Clearing first means a reload never mixes old and new holders.
            Call RemoveContents()
            If (IsNothing(dt)) OrElse dt.Rows.Count = 0 Then
                Return
            Else
                For Each row In dt.Rows
                    intRetVal = Add(CInt(IIf(IsDBNull(row("BranchCode")), 0, row("BranchCode"))), _
                                    CDbl(IIf(IsDBNull(row("Acno")), 0, row("Acno"))), _
                                    row("Name").ToString, row("BirthDate"), _
                                    IIf(IsDBNull(row("Auto")), 0, row("Auto")), _
                                    CInt(IIf(IsDBNull(row("CustNo")), 0, row("CustNo"))), _
                                    CShort(IIf(IsDBNull(row("Status")), 0, row("Status"))), _
                                    IIf(IsDBNull(row("DepositNumber")), 0, row("DepositNumber")))
                Next


            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Walks from the last position down to 1 because removing by position shifts later items
    ''' forward; counting upwards would skip items and run past the end. For example, with 3 items
    ''' it deletes positions 3, 2, 1.
    ''' </summary>
    Public Sub RemoveContents()
        Try
            Dim intRecNo As Object
            If mcolJointNames.Count > 0 Then
                For intRecNo = mcolJointNames.Count To 1 Step -1
                    Call Delete(CType(intRecNo, Int16))
                Next


            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False without writing anything when IsValid fails, leaving the reason in strError;
    ''' otherwise returns True after every holder in the list has been handled.
    ''' </summary>
    Public Function Save(ByRef intAddEdit As AcAddEditEnum) As Boolean
        Dim objJN As bJointNames
        Dim objChanges As bChangeHistory
        Dim objRN As bRunningNumbers
        Dim clsJointNamesColl As bJointNamesColl
        Try
            Dim lngNextSerial As Integer
            Dim intCounter As Object
            Dim strColName As String
            If IsValid() = False Then
                Exit Function
            End If
            objJN = New bJointNames
            objChanges = New bChangeHistory
            objRN = New bRunningNumbers
            ' A separate instance reloads the stored rows for the same account and serial, giving
            ' the before-image that FindStored compares each in-memory holder with.
            clsJointNamesColl = New bJointNamesColl
            With clsJointNamesColl
                Call .GetRecords(Me.dblAcNo, Me.intSrNo)
            End With

            ' One batch number is fetched per Save, so all history entries from this call share
            ' it; when RecordChanges is False it stays 0.
            If Me.RecordChanges = True Then
                'get the next allocatable serial number
                With objRN
                    lngNextSerial = CInt(.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
                End With
            End If
            With Me.mcolJointNames
                For intCounter = 1 To .Count
                    ' A non-zero Auto_Renamed marks a row already stored; zero marks a holder
                    ' added in memory that must be inserted.
                    If .Item(intCounter).Auto_Renamed <> 0 Then
                        'existing records
                        Call objJN.GetRecord(.Item(intCounter).BranchCode, .Item(intCounter).Auto_Renamed)
                        ' Compares with the stored row that has the same Auto_Renamed value. When
                        ' none is found an empty bJointNames is used. Only CustNo and Status
                        ' changes cause an update.
                        Dim objOld As bJointNames = FindStored(clsJointNamesColl, CType(.Item(intCounter), bJointNames))
                        If (.Item(intCounter).CustNo <> objOld.CustNo) Or (.Item(intCounter).Status <> objOld.Status) Then
                            'if records are changed
                            objJN.BranchCode = .Item(intCounter).BranchCode
                            objJN.AcNo = .Item(intCounter).Acno
                            objJN.DepositNumber = .Item(intCounter).DepositNumber
                            objJN.Name = .Item(intCounter).Name
                            objJN.BirthDate = .Item(intCounter).BirthDate
                            objJN.CustNo = .Item(intCounter).CustNo
                            objJN.Status = .Item(intCounter).Status
                            ' The update writes all the copied fields of the holder, although only
                            ' a CustNo or Status change triggers it.
                            Call objJN.InsertUpdateRecord(DataUpdateEnum.Update)
                            If Me.RecordChanges = True Then
                                'Insert into change history
                                If .Item(intCounter).Status <> objOld.Status Then
                                    'Status has changed
                                    strColName = "Status"
                                    ' If both Status and CustNo changed, only the Status change is
                                    ' logged, because this branch is taken first.
                                    objChanges.OldValue = CStr(objOld.Status)
                                    objChanges.OldDesc = "Active"
                                    objChanges.NewValue = CStr(.Item(intCounter).Status)
                                    ' Status 9 is logged as Deleted and any other new status as
                                    ' Modified. For example, old 0 and new 9 give OldValue 0,
                                    ' NewValue 9 and NewDesc Deleted.
                                    If .Item(intCounter).Status <> 9 Then
                                        objChanges.NewDesc = "Modified"
                                    Else
                                        objChanges.NewDesc = "Deleted"
                                    End If
                                Else
                                    strColName = "CustNo"
                                    'Unchanged so old remains old
                                    objChanges.OldValue = CStr(objOld.CustNo)
                                    objChanges.OldDesc = "Old Cust No : " & objOld.CustNo
                                    objChanges.NewValue = CStr(.Item(intCounter).CustNo)
                                    objChanges.NewDesc = "New Cust No : " & .Item(intCounter).CustNo
                                End If
                                ' The history row carries the branch's working date from
                                ' FetchWorkingDate, the user from lngUserID and the holder's
                                ' Auto_Renamed value.
                                objChanges.AddChanges(CInt(.Item(intCounter).BranchCode), lngNextSerial, "JointNames", strColName, objChanges.OldValue, objChanges.OldDesc, objChanges.NewValue, objChanges.NewDesc, CDbl(.Item(intCounter).Acno), CShort(.Item(intCounter).DepositNumber), FetchWorkingDate((.Item(intCounter).BranchCode)), lngUserID, 0, 0, 0, DBNull.Value, CDbl(.Item(intCounter).Auto_Renamed), 0, AccountOpeningProcessEnum.Modify, Nothing)
                            End If
                        End If
                    Else
                        objJN.BranchCode = .Item(intCounter).BranchCode
                        objJN.AcNo = .Item(intCounter).Acno
                        objJN.DepositNumber = .Item(intCounter).DepositNumber
                        objJN.Name = .Item(intCounter).Name
                        objJN.BirthDate = .Item(intCounter).BirthDate
                        objJN.CustNo = .Item(intCounter).CustNo
                        ' New holders are inserted with Status 0 whatever Status the in-memory
                        ' item has.
                        objJN.Status = 0
                        Call objJN.InsertUpdateRecord(DataUpdateEnum.Insert)
                        If RecordChanges = True Then
                            ' An insert is logged as "New Record" with the customer number in both
                            ' the old and new descriptions, and Auto_Renamed is read from objJN
                            ' after InsertUpdateRecord.
                            objChanges.AddChanges(CInt(.Item(intCounter).BranchCode), lngNextSerial, "JointNames", "Status", "New Record", "New Record,Cust No:" & CStr(objJN.CustNo), "New Record", "New Record,Cust No:" & CStr(objJN.CustNo), CDbl(.Item(intCounter).Acno), CShort(.Item(intCounter).DepositNumber), FetchWorkingDate((.Item(intCounter).BranchCode)), lngUserID, 0, 0, 0, DBNull.Value, objJN.Auto_Renamed, 0, AccountOpeningProcessEnum.Modify, Nothing)

                        End If

                    End If
                Next intCounter
            End With
            Save = True
            ' Reset so that a later Save on the same instance writes no history unless
            ' RecordChanges is set again.
            RecordChanges = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Save", g_modName)
        Finally
            objJN = Nothing
            clsJointNamesColl = Nothing
            objChanges = Nothing
            objRN = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Linear search by Auto_Renamed in which the first match wins; when nothing matches, Save
    ''' compares against a new, unloaded bJointNames.
    ''' </summary>
    Private Function FindStored(ByVal coll As bJointNamesColl, ByVal objItem As bJointNames) As bJointNames
        Dim objOld As bJointNames
        For Each objOld In coll
            If objOld.Auto_Renamed = objItem.Auto_Renamed Then
                Return objOld
            End If
        Next
        Return New bJointNames
    End Function
    ''' <summary>
    ''' Loads the account for dblAcNo and intSrNo and its main customer, then checks each holder in
    ''' list order. It stops at the first failure and sets strError to the matching message. A list
    ''' with no holders passes once the account is found.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objCust, objMainCustomer As bCustomer
        Dim objAcc As bAccounts
        Try
            Dim lngCustNo As Integer

            objMainCustomer = New bCustomer
            objCust = New bCustomer
            objAcc = New bAccounts

            With objAcc
                ' If the account cannot be loaded, no holder is checked.
                If .GetRecord(dblAcNo, intSrNo, 0, 0, True, True) = False Then
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0949")
                    Return False
                Else
                    Call objMainCustomer.GetRecord(objAcc.CustomerNumber)
                End If

            End With
            Dim intCount As Object
            For intCount = 1 To Me.Count
                lngCustNo = mcolJointNames.Item(intCount).CustNo
                ' A CustNo of 0 means no customer was chosen for this holder.
                If lngCustNo = 0 Then
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0950")
                    Return False
                Else
                    If objCust.GetRecord(CInt(lngCustNo)) = False Then
                        strError = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0951"), lngCustNo)
                        Return False
                    ElseIf objCust.Minor = 1 Then
                        strError = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0952"), lngCustNo)
                        Return False
                    ElseIf objMainCustomer.CustomerBaseType = CustomerTypesEnum.Individual AndAlso objCust.CustomerBaseType = CustomerTypesEnum.Corporate Then
                        strError = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0953"), lngCustNo)
                        Return False
                    ElseIf objAcc.CustomerNumber = lngCustNo Then
                        strError = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0954"), lngCustNo)
                        Return False
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)

        Finally
            objCust = Nothing
            objMainCustomer = Nothing
            objAcc = Nothing

        End Try


    End Function


#Region " IDisposable Support "
    ''' <summary>
    ''' Clears the holder list and suppresses finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag makes the clearing run only once, even if Dispose is called again.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True
            Call RemoveContents()
        End If
    End Sub
#End Region
End Class
