' Checks whether a demand draft or pay order instrument may go through a cancellation,
' revalidation, duplicate, annulment or lost-draft operation. IsValid picks a validator from
' OperationType and DDBCType, and several validators come down to fIsDDCancalable or
' fIsBCPOCancalable. Those two look the instrument up in the remittance transaction, issue or pay
' order, paid and draft-lost records. Each failed check appends a resource message to the shared
' ErrorStr and clears a result flag without stopping, so one call reports every reason. Callers
' must set the instrument members (branch, alpha, number, dates, type, operation) first, because
' unset arguments fall back to them.
#Region "Directives"

Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

Partial Public Class bRemitTransaction : Inherits BusinessCommon
#Region "Class Members"

#Region "Local Constants"

    '**** Module Name
    'This Module Name is Passed to error handling function to identify the 
    'source of error

#End Region

#Region "Class Private Members"

#Region "Class Public Members"
''' <summary>
''' Returns True only when no check fails, and its reasons build up in ErrorStr. Each Optional
''' argument left at its default (0, "", Nothing) is replaced by the matching member, so a caller
''' can pass nothing and rely on the object's current instrument.
''' </summary>
Public Function fIsDDCancalable(Optional ByVal pBranchId As Integer = 0, _
Optional ByVal pAlphaNo As String = "", _
Optional ByVal pInstNo As String = "", _
Optional ByVal pTrnDate As Object = Nothing) As Boolean
    Dim flg As Boolean
    Dim objDraftLost As dDraftLost
    Dim objDDPaid As bDDPaid
    Dim objRemit As bTrnRemitDetails
    Dim objDTRemittxn As dRemitTransaction
    Dim dt As DataTable
    Dim RemitBranchCode As Integer
    Try
        If pBranchId = 0 Then
            pBranchId = Me.BranchCode
        End If
        If pAlphaNo = "" Then
            pAlphaNo = Me.InstrumentAlpha
        End If
        If pInstNo = "" OrElse pInstNo = 0 Then
            pInstNo = Me.InstrumentNumber
        End If
        If IsNothing(pTrnDate) Then
            pTrnDate = Me.TrnDate
        End If
        objDDPaid = New bDDPaid
        objDraftLost = New dDraftLost
        objRemit = New bTrnRemitDetails()
        objDTRemittxn = New dRemitTransaction
        ' The flag starts True and is only ever cleared. Later checks still run after a failure,
        ' so ErrorStr collects every blocking reason rather than only the first.
        flg = True

        With objDTRemittxn

            ' Any type other than DemandDraft is looked up as a pay order in the remittance
            ' transaction table.
            If Me.DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                dt = .GetRecord(pBranchId, pAlphaNo, pInstNo, pTrnDate, EnumClass.RemittanceParam.DemandDraft, "")
            Else
                dt = .GetRecord(pBranchId, pAlphaNo, pInstNo, pTrnDate, EnumClass.RemittanceParam.BCPO, "")

            End If
            ' Only the first returned row is examined. A null TrnType skips all four
            ' pending-authorisation checks, and a null flag column skips just its own check.
            If dt.Rows.Count <> 0 Then
                dr = dt.Rows(0)
                With dt
                    If Not IsDBNull(dr("TrnType")) Then
                        If Not IsDBNull(dr("IsCancelAuthorised")) Then
                            ' An operation recorded on the instrument but not yet authorised
                            ' blocks a new one. The message is formatted with the row's BatchNo so
                            ' the user can find the pending batch.
                            If dr("TrnType") = EnumClass.BCPOStatusEnum.BCPOCancelled And dr("IsCancelAuthorised") <> EnumClass.AuthorisedEnum.Authorised Then
                                ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0613"), dr("BatchNo"))
                                flg = False
                            End If
                        End If

                        If Not IsDBNull(dr("IsRevalidationAuthorised")) Then
                            If dr("TrnType") = EnumClass.BCPOStatusEnum.BCPOValidated And dr("IsRevalidationAuthorised") <> EnumClass.AuthorisedEnum.Authorised Then
                                ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0614"), dr("BatchNo"))
                                flg = False
                            End If
                        End If

                        If Not IsDBNull(dr("IsDuplicateAuthorised")) Then
                            If dr("TrnType") = EnumClass.BCPOStatusEnum.BCPODuplicateIssued And dr("IsDuplicateAuthorised") <> EnumClass.AuthorisedEnum.Authorised Then
                                ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0615"), dr("BatchNo"))
                                flg = False
                            End If
                        End If

                        If Not IsDBNull(dr("IsLostAuthorised")) Then
                            If dr("TrnType") = EnumClass.BCPOStatusEnum.IS_LD And dr("IsLostAuthorised") <> EnumClass.AuthorisedEnum.Authorised Then
                                ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0616"), dr("BatchNo"))
                                flg = False
                            End If
                        End If
                    End If
                End With
            End If
        End With
        With objRemit
            ' This lookup always asks for a DemandDraft record, whatever DDBCType is. When it
            ' finds nothing, Msg1287 is added and the instrument is rejected.
            If .fGetRecordOnDDPONo(pBranchId, pAlphaNo, pInstNo, pTrnDate, EnumClass.RemittanceParam.DemandDraft) = True Then
                ' The branch that issued the draft, not the current branch, is where a pending
                ' payment authorisation is looked for.
                RemitBranchCode = .RemBranchCode
                ' Checking Authorisation at The Branch 
                If mTrnDailyMtlyTrans.CheckDDPaidInAuthorisedLst(RemitBranchCode, pAlphaNo, pInstNo) = True Then
                    flg = False
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1286") & vbCrLf
                End If
                If .InstrumentStatus = EnumClass.DDStatusEnum.Cancelled Then
                    flg = False
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0607") & vbCrLf
                End If
                ' A draft still in Issued status blocks every operation except
                ' DuplicateCancellation.
                If Me.OperationType <> EnumClass.RemitTransOperationType.DuplicateCancellation Then
                    If .InstrumentStatus = EnumClass.DDStatusEnum.Issued Then
                        flg = False
                        ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0609") & vbCrLf
                    End If
                End If
                If .InstrumentStatus = iPay.ddOnPressrdPay Then
                    flg = False
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0610") & vbCrLf
                End If
                ' The flag may already be False from the remittance-transaction checks above. Any
                ' earlier failure therefore also adds the operation-specific summary line, for
                ' example Msg0608 for a Cancellation.
                If flg = False Then
                    If Me.OperationType = EnumClass.RemitTransOperationType.Cancellation Then
                        ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0608") & vbCrLf
                    ElseIf Me.OperationType = EnumClass.RemitTransOperationType.Revalidation Then
                        ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0619") & vbCrLf
                    ElseIf Me.OperationType = EnumClass.RemitTransOperationType.DuplicateDraft Then
                        ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0620") & vbCrLf
                    ElseIf Me.OperationType = EnumClass.RemitTransOperationType.DuplicateCancellation Then
                        ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0621") & vbCrLf
                    End If
                End If
            Else
                ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1287") & vbCrLf
                flg = False
            End If
        End With

        ' CInt requires a numeric instrument number; a non-numeric one raises an error, which
        ' is rethrown through LANVOVEXError.
        If objDDPaid.GetRecordForDDNo(Me.BranchCode, pAlphaNo, CInt(pInstNo), Nothing) = True Then
            flg = False
            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0611") & vbCrLf
        End If

        dt = objDraftLost.GetRecordOnInstNo(pAlphaNo, pInstNo, Me.DDBCType, "")
        ' When the draft-lost lookup returns Nothing, the result so far is returned without the
        ' lost-record checks.
        If dt Is Nothing Then Return flg
        If dt.Rows.Count <> 0 Then
            If Not IsDBNull(dt.Rows(0)("TrnIndicator")) Then

                ' The TrnIndicator of the first lost-record row picks the rejection message.
                ' Duplicate draft or payment gives Msg1288, annulment or duplicate cancellation
                ' gives Msg1289, lost reversal gives Msg1290 and discard gives Msg1291. Any other
                ' indicator leaves the flag unchanged.
                If dt.Rows(0)("TrnIndicator") = EnumClass.RemitTransOperationType.DuplicateDraft _
                Or dt.Rows(0)("TrnIndicator") = EnumClass.RemitTransOperationType.DuplicatePayment Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1288") & vbCrLf
                    flg = False
                ElseIf dt.Rows(0)("TrnIndicator") = EnumClass.RemitTransOperationType.Annulment _
                Or dt.Rows(0)("TrnIndicator") = EnumClass.RemitTransOperationType.DuplicateCancellation Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1289") & vbCrLf
                    flg = False
                ElseIf dt.Rows(0)("TrnIndicator") = EnumClass.RemitTransOperationType.DD_LostReversal Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1290") & vbCrLf
                    flg = False
                ElseIf dt.Rows(0)("TrnIndicator") = EnumClass.RemitTransOperationType.Discard Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1291") & vbCrLf
                    flg = False
                End If
            End If
        End If
        Return flg

    Catch ex As Exception
        Throw LANVOVEXError(ex, "fIsDDCancalable", gModuleName)
    End Try
End Function
''' <summary>
''' The pay-order counterpart of fIsDDCancalable. It follows the same defaulting and
''' message-collecting pattern. The instrument is identified by branch, account number (defaulting
''' to DraftCode), number and date rather than by an alpha prefix.
''' </summary>
Public Function fIsBCPOCancalable(Optional ByVal pBranchId As Integer = 0, _
                             Optional ByVal pBCAcNo As Double = 0.0, _
                             Optional ByVal pInstNo As String = "", _
                             Optional ByVal pTrnDate As Object = Nothing) As Boolean

    Dim flg As Boolean
    Dim objDTDraftLost As bDraftLost
    Dim objpodraft As bPayOrderTransactions
    Dim objDTRemittxn As dRemitTransaction
    Dim dt As DataTable
    Try
        If pBranchId = 0 Then
            pBranchId = Me.BranchCode
        End If
        If pBCAcNo = 0 Then
            pBCAcNo = Me.DraftCode
        End If
        If pInstNo = "" OrElse pInstNo = 0 Then
            pInstNo = Me.InstrumentNumber
        End If
        If IsNothing(pTrnDate) Then
            pTrnDate = Me.TrnDate
        End If
        objpodraft = New bPayOrderTransactions
        objDTDraftLost = New bDraftLost
        objDTRemittxn = New dRemitTransaction
        flg = True

        With objDTRemittxn

            ' The pay order is looked up with an empty alpha. The branch, number and date alone
            ' select the row.
            dt = .GetRecord(pBranchId, "", pInstNo, pTrnDate, EnumClass.RemittanceParam.BCPO, "")

            If dt.Rows.Count <> 0 Then
                With dt
                    If Not IsDBNull(.Rows(0).Item("TrnType")) Then
                        ' Unlike the draft version, a null authorisation flag is not skipped here.
                        ' Val of the null concatenated with "" gives 0, so the row counts as
                        ' pending unless Authorised itself is 0.
                        If .Rows(0).Item("TrnType") = EnumClass.BCPOStatusEnum.BCPOCancelled And (Val(.Rows(0).Item("IsCancelAuthorised") & "") <> EnumClass.AuthorisedEnum.Authorised) Then
                            ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0613"), .Rows(0).Item("BatchNo"))
                            flg = False
                        End If
                        If .Rows(0).Item("TrnType") = EnumClass.BCPOStatusEnum.BCPOValidated And (Val(.Rows(0).Item("IsRevalidationAuthorised") & "") <> EnumClass.AuthorisedEnum.Authorised) Then
                            ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0614"), .Rows(0).Item("BatchNo"))
                            flg = False
                        End If
                        If .Rows(0).Item("TrnType") = EnumClass.BCPOStatusEnum.BCPODuplicateIssued And (Val(.Rows(0).Item("IsDuplicateAuthorised") & "") <> EnumClass.AuthorisedEnum.Authorised) Then
                            ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0615"), .Rows(0).Item("BatchNo"))
                            flg = False
                        End If
                        If .Rows(0).Item("TrnType") = EnumClass.BCPOStatusEnum.IS_LD And (Val(.Rows(0).Item("IsLostAuthorised") & "") <> EnumClass.AuthorisedEnum.Authorised) Then
                            ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0616"), .Rows(0).Item("BatchNo"))
                            flg = False
                        End If

                    End If


                End With
            End If
        End With
        With objpodraft
            ' When no pay order matches these keys, Msg0638 is added and the instrument is
            ' rejected.
            If .GetRecordForTrans(pBranchId, pBCAcNo, pTrnDate, pInstNo) = True Then
                ' A paid pay order blocks every operation. Msg0634 is followed by a line naming
                ' the attempted operation, for example Msg0637 for Annulment.
                If .Status = EnumClass.BCPOStatusEnum.Paid Then
                    flg = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0634") & vbCrLf
                    If Me.OperationType = EnumClass.RemitTransOperationType.Cancellation Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0608") & vbCrLf
                    ElseIf Me.OperationType = EnumClass.RemitTransOperationType.Revalidation Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0619") & vbCrLf
                    ElseIf Me.OperationType = EnumClass.RemitTransOperationType.Annulment Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0637") & vbCrLf
                    ElseIf Me.OperationType = EnumClass.RemitTransOperationType.DuplicateCancellation Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0621") & vbCrLf
                    ElseIf Me.OperationType = EnumClass.RemitTransOperationType.DuplicateDraft Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1292") & vbCrLf
                    End If
                ElseIf .Status = EnumClass.BCPOStatusEnum.Cancelled Then
                    flg = False
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0635") & vbCrLf & _
                                GetBusinessMessage(BusinessResource.CommonResource, "Msg0608") & vbCrLf
                ' This branch is reached only when Status is not Cancelled, since that case is
                ' tested just above. The inner Cancelled tests therefore never match, and a
                ' CancelValidated pay order is always rejected: Msg1293 for DuplicateCancellation,
                ' otherwise Msg0636 plus Msg0608.
                ElseIf .Status = EnumClass.BCPOStatusEnum.CancelValidated Then
                    If Me.OperationType = EnumClass.RemitTransOperationType.DuplicateCancellation Then
                        If Not (.Status = EnumClass.BCPOStatusEnum.Cancelled Or .Status = EnumClass.BCPOStatusEnum.Cancelled) Then
                            flg = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1293") & vbCrLf
                        End If
                    Else
                        If Not .Status = EnumClass.BCPOStatusEnum.Cancelled Then
                            flg = False
                            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0636") & vbCrLf & _
                                        GetBusinessMessage(BusinessResource.CommonResource, "Msg0608") & vbCrLf
                        End If
                    End If
                ' A frozen pay order adds no message and leaves the flag as it is.
                ElseIf .Status = EnumClass.BCPOStatusEnum.freeze Then
                End If
            Else
                flg = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0638") & vbCrLf
            End If
        End With
        With objDTDraftLost
            ' Any draft-lost record for this instrument number rejects it, whatever its status.
            ' The status only chooses the message: Msg1294 for lost, Msg0622 for reversed. These
            ' messages end with "|" rather than a line break.
            If .GetRecord("", pInstNo, EnumClass.RemittanceParam.BCPO, Nothing) = True Then
                flg = False
                If .Status = EnumClass.DraftLostStatus.DraftLost Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1294") & "|"
                ElseIf .Status = EnumClass.DraftLostStatus.Reversed Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0622") & "|"
                End If
            End If
        End With
    Catch ex As Exception
        Throw LANVOVEXError(ex, "fIsBCPOCancalable", gModuleName)
    End Try
    ' The flag is returned after the Try block, so it reflects every check above unless an
    ' exception was rethrown.
    Return flg


End Function


#End Region

#End Region

#End Region

#Region "Class Public Methods"


    ''' <summary>
    ''' Dispatches on OperationType and then DDBCType to the matching validator. When no branch
    ''' assigns a result, the function returns False, the Boolean default.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ' Only the five listed instrument types are accepted. Any other type appends Msg1295
            ' to ErrorStr.
            If Not Me.DDBCType = EnumClass.RemittanceParam.BCPO And _
                Not Me.DDBCType = EnumClass.RemittanceParam.DemandDraft And _
                Not Me.DDBCType = EnumClass.RemittanceParam.PhysicalInstruments And _
        Not Me.DDBCType = EnumClass.RemittanceParam.ReciptsIssued And Not Me.DDBCType = EnumClass.RemittanceParam.Instruments Then
                Me.ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1295") & "|"
                IsValid = False
            End If
            If Me.OperationType = EnumClass.RemitTransOperationType.Cancellation Then
                If Me.DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                    IsValid = IsValidDD()
                ElseIf Me.DDBCType = EnumClass.RemittanceParam.BCPO Then
                    IsValid = IsValidBCPO()
                End If
            ElseIf Me.OperationType = EnumClass.RemitTransOperationType.Revalidation Then
                If Me.DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                    IsValid = IsValidDD()
                ElseIf Me.DDBCType = EnumClass.RemittanceParam.BCPO Then
                    IsValid = IsValidBCPO()
                End If
            ElseIf Me.OperationType = EnumClass.RemitTransOperationType.DuplicateCancellation Then
                If Me.DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                    IsValid = IsValidDupDD()
                Else
                    IsValid = IsValidDupBCPO()
                End If

            ElseIf Me.OperationType = EnumClass.RemitTransOperationType.DuplicateDraft Or Me.OperationType = EnumClass.RemitTransOperationType.Annulment Then
                If Me.DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                    IsValid = IsValidDDLost()
                ElseIf Me.DDBCType = EnumClass.RemittanceParam.BCPO Then
                    IsValid = IsValidBCPOLost()
                End If

            ElseIf Me.OperationType = EnumClass.RemitTransOperationType.DD_LostReversal Then
                ' Lost reversal passes InstrumentDate as the transaction date, while the other
                ' validators use their own defaults.
                IsValid = IsValidDDLostReversal(Me.BranchCode, Me.InstrumentAlpha, Me.InstrumentNumber, Me.InstrumentDate)
            End If

            ' This check runs after dispatch, so a zero instrument number returns False even when
            ' the chosen validator passed. Its message comes after any the validator added.
            If Me.InstrumentNumber = 0 Then
                Me.ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1296") & vbCrLf
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

#End Region

#Region "Class Private Functions"

''' <summary>
''' Passes only when a remittance transaction exists and its first row is not an unauthorised
''' lost-draft entry. Any other TrnType, or an authorised lost entry, returns True.
''' </summary>
Private Function IsValidDDLostReversal(Optional ByVal pBranchId As Integer = 0, _
Optional ByVal pAlphaNo As String = "", _
Optional ByVal pInstNo As String = "", _
Optional ByVal pTrnDate As Object = Nothing) As Boolean

    Dim objDTRemittxn As dRemitTransaction
    Dim dt As DataTable
    Try
        objDTRemittxn = New dRemitTransaction
        With objDTRemittxn
            If Me.DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                dt = .GetRecord(pBranchId, pAlphaNo, pInstNo, pTrnDate, EnumClass.RemittanceParam.DemandDraft, "")
            Else
                dt = .GetRecord(pBranchId, pAlphaNo, pInstNo, pTrnDate, EnumClass.RemittanceParam.BCPO, "")
            End If
            ' No remittance transaction means there is nothing to reverse, so Msg1297 is added and
            ' the call fails at once.
            If dt.Rows.Count = 0 Then
                Me.ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1297")
                Return False
            End If
            With dt
                If .Rows(0).Item("TrnType") = EnumClass.BCPOStatusEnum.IS_LD And .Rows(0).Item("IsLostAuthorised") <> EnumClass.AuthorisedEnum.Authorised Then
                    Me.ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0616"), .Rows(0).Item("BatchNo"))
                    Return False
                Else
                    Return True
                End If
            End With

        End With


    Catch ex As Exception
        Throw LANVOVEXError(ex, "IsValidDDLostReversal", gModuleName)
    End Try
End Function
''' <summary>
''' Starts from the cancellation checks of IsValidDD and then adds lost-draft requirements. Each
''' failing requirement appends its own message, so a caller sees all of them together.
''' </summary>
Private Function IsValidDDLost() As Boolean
    Try
        Dim objBranchMaster As New bBranchMaster
        IsValidDDLost = IsValidDD()
        ' A lost branch code of 0 means none was given. A non-zero code must match a branch in the
        ' branch master.
        If Me.LostBranchCode = 0 Then
            Me.ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1298")
            IsValidDDLost = False
        Else
            If objBranchMaster.GetRecord(Me.LostBranchCode) = False Then
                Me.ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1299")
                IsValidDDLost = False
            End If
        End If
        ' The page count must be set and non-zero. Or evaluates both sides, so the zero test runs
        ' even when the first test is true.
        If IsDBNull(Me.NoOfPages) Or Me.NoOfPages = 0 Then
            Me.ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1300")
            IsValidDDLost = False
        End If
    Catch ex As Exception
        Throw LANVOVEXError(ex, "IsValidDDLost", gModuleName)
    End Try
End Function
''' <summary>
''' The same rules as cancelling a pay order, plus a positive amount. For example, an amount of 0
''' adds Msg0392 and returns False even when fIsBCPOCancalable passed.
''' </summary>
Private Function IsValidBCPOLost() As Boolean
    Try
        Dim objBranchMaster As New bBranchMaster
        ' The instrument date is passed as the transaction date, so the pay-order lookups match on
        ' the date the instrument carries.
        If Me.fIsBCPOCancalable(Me.BranchCode, Me.DraftCode, Me.InstrumentNumber, Me.InstrumentDate) = True Then
            IsValidBCPOLost = True
        Else
            IsValidBCPOLost = False
        End If

        If Me.Amount <= 0 Then
            IsValidBCPOLost = False
            Me.ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0392")
        End If

    Catch ex As Exception
        Throw LANVOVEXError(ex, "GetRecord", gModuleName)
    End Try
End Function
#End Region

End Class
