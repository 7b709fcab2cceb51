' Keeps an in-memory, 1-based list of surety rows (bSuretyAccount) for one account and writes it
' back to storage. GetRecords loads the stored rows as a caret- and pipe-delimited string, which
' FillCollection splits and passes to Add. Save rejects the list when two rows share a surety
' code. Otherwise it reloads the stored rows into a second collection, updates changed rows and
' inserts rows whose Auto is 0. When RecordChanges is set, it also logs history under one batch
' number. Callers set dblAcNo and lngUserID before Save, and IsValidSurety checks a single surety
' code on its own.
Option Strict Off
Option Explicit On
Imports System.Collections

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bSuretyAccountColl
    Inherits BusinessCommon
    Implements IEnumerable
    Implements IDisposable

    ''' <summary>
    ''' Set on the first Dispose so later calls do nothing.
    ''' </summary>
    Private disposed As Boolean = False
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bSuretyAccountColl"
    ''' <summary>
    ''' VB Collection of bSuretyAccount rows, addressed by 1-based position or by the string key Add
    ''' gives; positions shift down after each removal.
    ''' </summary>
    Private mcolSuretyAccount As New Collection
    ''' <summary>
    ''' Messages from IsValidSurety and the duplicate check, each ending in "|".
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Account whose stored rows Save reloads for comparison; must be set before Save.
    ''' </summary>
    Public dblAcNo As Double
    ''' <summary>
    ''' User id written into each history entry.
    ''' </summary>
    Public lngUserID As Integer
    ''' <summary>
    ''' When True, Save takes a batch number and writes change history; when False it only writes
    ''' rows.
    ''' </summary>
    Public RecordChanges As Boolean

    Public ReadOnly Property Count() As Short
        Get
            Count = mcolSuretyAccount.Count
        End Get
    End Property

    Public Function Item(ByRef Index As Object) As bSuretyAccount
        Try
            ' An index past the end yields a new empty row instead of an error; zero or a negative
            ' index still reaches the Collection, whose error is rethrown through LANVOVEXError.
            If Index > mcolSuretyAccount.Count Then Item = New bSuretyAccount : Exit Function
            Item = mcolSuretyAccount.Item(Index)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try
    End Function

    Public Function Delete(ByVal Index As Short) As Boolean
        Try
            ' Removes by 1-based position, so every later row moves up one place.
            mcolSuretyAccount.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", g_modName)
        End Try
    End Function

    Public Function Add(ByVal pAuto As Object, ByVal pBranchCode As Integer, ByVal pAcNo As Double, _
                ByVal pSuretyCode As Integer, ByVal pStatus As Short) As Boolean

        Dim objResources As bSuretyAccount
        Dim lngNewIndex As Short
        Dim strCustName As String

        Const conRoutine As String = "Add"

        Try
            lngNewIndex = NextFreeKey(mcolSuretyAccount)

            objResources = New bSuretyAccount
            With objResources
                .Auto_Renamed = pAuto
                .BranchCode = pBranchCode
                .Acno = pAcNo
                .SuretyCode = pSuretyCode
                .Status = pStatus
            End With

            ' The key is the 1-based position at the time of adding, or the next number no item
            ' holds, converted to text.
            mcolSuretyAccount.Add(objResources, lngNewIndex)
            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            objResources = Nothing
        End Try
    End Function

    Public Function NewEnum() As Object
        ' Returns the same enumerator as GetEnumerator; both walk the rows in position order.
        NewEnum = mcolSuretyAccount.GetEnumerator
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        GetEnumerator = mcolSuretyAccount.GetEnumerator
    End Function

    Public Sub GetRecords(ByVal pAcNo As Double)

        Dim objSuretyMaster As bSuretyAccount
        Const conRoutine As String = "GetRecords"
        Try
            objSuretyMaster = New bSuretyAccount
            ' GetList returns the stored rows for the account, and GetStrings is given "^" and
            ' "|", the same field and record separators FillCollection splits on; the result
            ' replaces the current contents.
            FillCollection(GetStrings(objSuretyMaster.GetList(pAcNo), "^", "|"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            objSuretyMaster = Nothing
        End Try
    End Sub

    Private Sub FillCollection(ByRef strList As String)
        Dim lngCnt As Short
        Dim strSplit As Object
        Dim strData As Object
        Dim blnRet As Boolean
        Const conRoutine As String = "FillCollection"
        Try
            ' Clears first, so a reload never mixes old and new rows, and an empty list leaves the
            ' collection empty.
            RemoveContents()
            If strList = "" Then Exit Sub
            strData = Split(strList, "|")
            For lngCnt = 0 To UBound(strData)
                ' Each record must carry at least five fields; a shorter one makes strSplit(4)
                ' fail and the error is rethrown.
                strSplit = Split(strData(lngCnt), "^")
                ' Fields are Auto, branch, account, surety code, status. For example,
                ' "7^2^1001^45^0" gives Auto "7", branch 2, account 1001, surety 45, status 0.
                ' Val turns a non-numeric field into 0.
                blnRet = Add(strSplit(0), Val(strSplit(1)), Val(strSplit(2)), _
                Val(strSplit(3)), Val(strSplit(4)))
            Next lngCnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally

        End Try
    End Sub

    Public Sub RemoveContents()
        Dim lngCnt As Object
        Const conRoutine As String = "RemoveContents"
        Try
            If mcolSuretyAccount.Count > 0 Then
                ' Removes from the last position down so each remaining position stays valid;
                ' counting up would skip rows as positions shift.
                For lngCnt = mcolSuretyAccount.Count To 1 Step -1
                    Delete(lngCnt)
                Next lngCnt
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally

        End Try
    End Sub

    Public Function IsValidSurety(ByVal lngSuretyCd As Integer, ByRef lgRtnCustID As Integer, ByRef strRtnCustName As String) As Boolean
        Dim objSuretyCtl As bSuretyMaster

        Const conRoutine As String = "IsValidSurety"
        Try
            'Initialise
            ErrorStr = ""
            objSuretyCtl = New bSuretyMaster

            ' Starts as valid; each failed check below sets False and appends its own message, so
            ' several reasons can be reported at once.
            IsValidSurety = True

            With objSuretyCtl
                If .GetRecord(lngSuretyCd) Then
                    ' The customer number is returned even when the checks below fail; the name is
                    ' returned only when the customer check passes.
                    lgRtnCustID = .CustNo
                    If .IsValidCustomer(.CustNo, 11) Then
                        strRtnCustName = .CustomerName
                    Else
                        IsValidSurety = False
                        ErrorStr = .ErrorStr & "|"
                    End If

                    ' A deleted surety and an authorised surety are each rejected here,
                    ' independently of the customer check.
                    If .Status = SuretyMasterStatusEnum.mtdeleted Then
                        IsValidSurety = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0207") & "|"
                    End If

                    If .Authorised Then
                        IsValidSurety = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0206") & "|"
                    End If

                Else
                    ' When no surety record is found, only the not-found message is given and both
                    ' ByRef outputs are left as they were.
                    IsValidSurety = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0208") & "|"
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            objSuretyCtl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False without writing anything when the duplicate check fails, leaving the reason in
    ''' ErrorStr; otherwise writes every changed or new row and returns True.
    ''' </summary>
    Public Function Save(ByRef intAddEdit As AcAddEditEnum) As Boolean
        Dim objhistory As bChangeHistory
        Dim objRunningNumber As bRunningNumbers
        Dim objSuretyAcCtr As bSuretyAccount = New bSuretyAccount
        Dim objOldColl As bSuretyAccountColl
        Dim objOldRow As bSuretyAccount
        Dim lngTranCode As Integer
        Dim intCount As Short
        Dim strAccountName As String
        Dim lngCustID As Integer
        Dim strCustomerName As String
        Dim blnRet As Boolean
        Dim strField As String
        Const conRoutine As String = "Save"

        Try
            objSuretyAcCtr = New bSuretyAccount
            objhistory = New bChangeHistory
            objRunningNumber = New bRunningNumbers
            objOldColl = New bSuretyAccountColl
            'Check for duplicates
            If checkSameSuretyInColl() Then Return False
            ' Reloads the stored rows so each row can be compared with the stored row of the same
            ' Auto.
            objOldColl.GetRecords(dblAcNo)

            ' One batch number per Save, so every history entry from this save shares it.
            If RecordChanges Then lngTranCode = objRunningNumber.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With mcolSuretyAccount
                For intCount = 1 To .Count
                    ' Looks up the customer name for the surety code; it is only used to extend
                    ' history descriptions.
                    strAccountName = New dSuretyAccount().GetCustNameBySuretyMasterAuto(CInt(.Item(intCount).SuretyCode))
                    ' Auto 0 marks a row not yet stored; any other value is an existing row.
                    If .Item(intCount).Auto_Renamed <> 0 Then
                        ' Loads the stored row into the shared control object; if it is not found
                        ' the row is skipped without error.
                        If objSuretyAcCtr.GetRecord(.Item(intCount).BranchCode, .Item(intCount).Auto_Renamed) Then
                            ' Rows are paired by Auto with the stored row.
                            objOldRow = objOldColl.FindByAuto(.Item(intCount).Auto_Renamed)
                            ' Only a change of surety code or status causes an update. FindByAuto
                            ' returns an empty row when the Auto is not among the reloaded rows,
                            ' so that row is compared with empty values.
                            If .Item(intCount).SuretyCode <> objOldRow.SuretyCode Or .Item(intCount).Status <> objOldRow.Status Then
                                ' The control object is reused across rows, so every field written
                                ' is set again here.
                                objSuretyAcCtr.BranchCode = .Item(intCount).BranchCode
                                objSuretyAcCtr.Acno = .Item(intCount).Acno
                                objSuretyAcCtr.SuretyCode = .Item(intCount).SuretyCode
                                objSuretyAcCtr.Status = .Item(intCount).Status
                                objSuretyAcCtr.InsertUpdateRecord(DataUpdateEnum.Update)

                                If RecordChanges Then
                                    ' If any changes than add to history
                                    If .Item(intCount).Status <> objOldRow.Status Then
                                        ' A status change is logged in preference to a surety code
                                        ' change; if both changed, only the status change is
                                        ' recorded. For example, old status 0 and new status 1
                                        ' give field Status, Active to Deleted.
                                        strField = "Status"
                                        objhistory.OldValue = objOldRow.Status
                                        objhistory.OldDesc = IIf(objOldRow.Status = 0, "Active", "Deleted")
                                        objhistory.NewValue = .Item(intCount).Status
                                        objhistory.NewDesc = IIf(.Item(intCount).Status = 0, "Active", "Deleted")
                                    Else
                                        strField = "SuretyCode"
                                        objhistory.OldValue = objOldRow.SuretyCode
                                        objhistory.OldDesc = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0209"), objOldRow.SuretyCode)
                                        objhistory.NewValue = .Item(intCount).SuretyCode
                                        objhistory.NewDesc = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0210"), .Item(intCount).SuretyCode)
                                        ' Description is capped at 200 characters after the
                                        ' customer name is appended.
                                        objhistory.NewDesc = Left((objhistory.NewDesc) & " " & strAccountName, 200)
                                    End If

                                    ' Entry is keyed by the row's Auto, with the branch's working
                                    ' date and the saving user.
                                    objhistory.AddChanges(.Item(intCount).BranchCode, lngTranCode, "SuretyAccount", strField, objhistory.OldValue, _
                                                    objhistory.OldDesc, objhistory.NewValue, objhistory.NewDesc, .Item(intCount).Acno, _
                                                    0, FetchWorkingDate(.Item(intCount).BranchCode), lngUserID, 0, 0, 0, System.DBNull.Value, .Item(intCount).Auto_Renamed, 0, AccountOpeningProcessEnum.cfNone, Nothing)
                                End If
                            End If
                        End If
                    Else
                        'New Record
                        objSuretyAcCtr.BranchCode = .Item(intCount).BranchCode
                        objSuretyAcCtr.Acno = .Item(intCount).Acno
                        objSuretyAcCtr.SuretyCode = .Item(intCount).SuretyCode
                        ' New rows are always inserted as status 0, whatever status the item
                        ' holds.
                        objSuretyAcCtr.Status = 0
                        objSuretyAcCtr.InsertUpdateRecord(DataUpdateEnum.Insert)

                        If RecordChanges Then
                            ' Uses the Auto held by the control object after the insert for the
                            ' history entry.
                            objhistory.AddChanges(.Item(intCount).BranchCode, lngTranCode, "SuretyAccount", "Status", "New Record", "New Record", "New Record", Left("New Record, Surety Code:" & .Item(intCount).SuretyCode & " " & strAccountName, 200), .Item(intCount).Acno, 0, FetchWorkingDate(.Item(intCount).BranchCode), lngUserID, 0, 0, 0, System.DBNull.Value, objSuretyAcCtr.Auto_Renamed, 0, AccountOpeningProcessEnum.cfNone, Nothing)
                        End If
                    End If

                Next intCount
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            objSuretyAcCtr = Nothing
            objOldColl = Nothing
            objhistory = Nothing
            objRunningNumber = Nothing
        End Try
    End Function

    Private Function FindByAuto(ByVal pAuto As Object) As bSuretyAccount
        Dim objRow As bSuretyAccount
        ' Linear search through the rows loaded by GetRecords; the first match wins.
        For Each objRow In mcolSuretyAccount
            If objRow.Auto_Renamed = pAuto Then Return objRow
        Next
        ' Never returns Nothing, so Save can read fields of the result directly.
        Return New bSuretyAccount
    End Function

    Private Function checkSameSuretyInColl() As Boolean
        Dim lngCnt As Short
        Dim lngCnt2 As Short
        Dim strSuretyCode As Integer
        Const conRoutine As String = "checkSameSuretyInColl"

        Try
            checkSameSuretyInColl = False

            ' Compares every pair in both orders, so a duplicate pair is found twice; fewer than
            ' two rows always returns False. For example, codes 45, 12, 45 match at positions 1
            ' and 3 and again at 3 and 1.
            For lngCnt = 1 To Count
                strSuretyCode = Me.Item(lngCnt).SuretyCode
                For lngCnt2 = 1 To Count
                    ' Skips comparing a row with itself.
                    If lngCnt2 = lngCnt Then GoTo Nxt_Row
                    If Me.Item(lngCnt2).SuretyCode = strSuretyCode Then
                        'Same code exists
                        checkSameSuretyInColl = True
                        ' Overwritten on each match, so only the last duplicate code found is
                        ' reported.
                        ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0211"), (strSuretyCode)) & "|"
                    End If
Nxt_Row:
                Next lngCnt2
            Next lngCnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clears the row collection once, whether called with True or False.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            disposed = True
            Me.RemoveContents()
        End If
    End Sub

End Class
