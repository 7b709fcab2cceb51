' Rejects a pending standing-instruction change, and also offers branch lists and a pre-edit
' validity check. Reject works on the record loaded by GetRecord(Code). For a rejected
' modification, it either clears indicator 9 or undoes the latest correction batch from change
' history, then saves through InsertUpdateRecord. For a rejected new record, it deletes the row in
' rsMain and saves that table through dStandingInstruction. The list methods pass their branch
' arguments to dStandingInstruction, and GetList also supplies the branch working date.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bStandingInstruction
    Inherits BusinessCommon

    'local variable(s) to hold property value(s)

    Public Function Reject(ByVal BranchID As Integer, ByVal AuthoId As AuthoIDEnum) As Boolean
        Try
            Dim objChangeHistory As New dChangeHistory
            Dim objSIData As New dStandingInstruction
            Dim rsChangeHist As DataTable
            Dim blnRejected As Boolean = False
            ' The current Supervisor is kept so it can be put back after the correction batch has
            ' been reversed.
            Dim mLastSupervisorID As Integer = Supervisor
            ' Both flags are cleared on every call, so a failed GetRecord leaves neither one set.
            blnPass = False
            blnReject = False
            If (GetRecord(Code)) = True Then
                If AuthoId = AuthoIDEnum.FirstUserModified Then
                    blnReject = True
                    Authorised = 0
                    ' Indicator 9 is undone by clearing the indicator and supervisor, without
                    ' touching change history.
                    If Indicator = 9 Then
                        Indicator = 0
                        Supervisor = 0
                    Else
                        rsChangeHist = objChangeHistory.GetListForCorrectionByFirstCode(Code, objChangeHistory.GetTableCode("STANDINGINSTRUCTION"))
                        If rsChangeHist.Rows.Count > 0 Then
                            ' The BatchId comes from the last row of the correction list, and then
                            ' every history entry of that batch for this table is reloaded.
                            rsChangeHist = objChangeHistory.GetListByBatchId(CInt(rsChangeHist.Rows(rsChangeHist.Rows.Count - 1)("BatchId")), BranchCode, , , objChangeHistory.GetTableCode("STANDINGINSTRUCTION"))
                            If rsChangeHist.Rows.Count > 0 Then
                                ReverseDetails(rsChangeHist)

                                ' The batch is marked using the last reloaded row's batchid and
                                ' the current Supervisor.
                                objChangeHistory.UpdateCorrectionBatch(CInt(rsChangeHist.Rows(rsChangeHist.Rows.Count - 1)("batchid")), BranchCode, Supervisor)
                            End If
                        End If
                        Authorised = 0
                        Supervisor = mLastSupervisorID
                    End If
                    ' Reject returns True only when this save succeeds; any other AuthoId, or a
                    ' missing record, returns False.
                    If InsertUpdateRecord(DataUpdateEnum.StandingInstruction) = True Then
                        blnRejected = True
                    End If
                ElseIf AuthoId = AuthoIDEnum.FirstUserAddNew Then
                    'This is the delete operation for an SI which has been awaiting authorisation
                    'Perform an actual delete
                    rsMain.Rows(0).Delete()
                    If objSIData.InsertUpdateRecord(rsMain) = True Then
                        blnRejected = True
                    End If
                End If
            End If
            objSIData = Nothing
            Reject = blnRejected
        Catch ex As Exception
            ' Any failure is rethrown wrapped with the method name and module.
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

    Public Function GetList(ByVal lgBranchId As Integer, Optional ByVal stExecuteUn As String = "") As DataTable
        Try
            Dim rsInfo As DataTable
            Dim objSIDLL As New dStandingInstruction
            ' The branch's working date is passed with the optional filter string.
            Dim WorkingDate As Date = FetchWorkingDate(lgBranchId)

            rsInfo = objSIDLL.GetList(lgBranchId, WorkingDate, stExecuteUn)

            GetList = rsInfo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function GetListForCorrDeletion(ByVal lgBranchId As Integer) As DataTable
        Try
            Dim rsInfo As DataTable
            Dim objSIDLL As New dStandingInstruction

            rsInfo = objSIDLL.GetListForCorrDeletion(lgBranchId)

            GetListForCorrDeletion = rsInfo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCorrDeletion", gModuleName)
        End Try
    End Function

    Public Function IsValidSI() As Boolean
        Try
            IsValidSI = True
            ' Checks stop at the first failure, so ErrorStr gains at most one "|"-terminated
            ' message per call.
            If mvarAuthorised <> 0 Then
                IsValidSI = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1376") & "|"
                Exit Function
            End If
            If mvarIndicator = 9 Then
                IsValidSI = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1377") & "|"
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidSI", gModuleName)
        End Try
    End Function
End Class
