' Validates and records remittance (DD/TT/BC) payments for the current transaction, and passes
' lookups and updates through to the dDailytransactions data object. The methods share the class's
' mvar fields (branch, account, amount, transaction date, token) and RemitDetails, and they report
' failures by adding resource messages to ErrorStr. IsValidHOPayment reads RemitDetails and
' mvarTrnDate, which must already hold the payment being checked. Any exception is rethrown
' through LANVOVEXError, tagged with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class uDailyTransactions
	Inherits BusinessCommon

    ''' <summary>
    ''' Returns the result of the data layer's CheckDDPaidInUnAuthorisedLst for the given remitting
    ''' branch, instrument alpha and instrument number.
    ''' </summary>
    Public Function CheckDDPaidInAuthorisedLst(ByVal lgRemitBr As Integer, _
                    ByVal sInstrAlpha As String, ByVal lgInstrNo As Integer) As Boolean

        Dim objTrans As New dDailytransactions

        Try
            objTrans = New dDailytransactions
            CheckDDPaidInAuthorisedLst = objTrans.CheckDDPaidInUnAuthorisedLst(lgRemitBr, sInstrAlpha, lgInstrNo)
            objTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDDPaidInAuthorisedLst", g_modName)
        End Try
    End Function

    '-------------------------------------------------------------------
    '
    ' FUNCTION: IsValidHOPayment
    '
    ' PURPOSE: This function should be called only when FXNgetSchemeFromAcNo
    '           is called. This will check the validity of any DD/TT/BC
    '           payment done from HO.
    '
    '-------------------------------------------------------------------
    Public Function IsValidHOPayment() As Boolean

        Dim lCheck As Boolean

        Try
            ' lCheck starts True and each failed rule only clears it, so every rule runs and all
            ' failure messages pile up in ErrorStr, each ending with "|".
            lCheck = True

            With RemitDetails
                ' A head-office payment is rejected when the remitting branch is the branch making
                ' the payment.
                If .RemBranchCode = mvarBranchCode Then
                    lCheck = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0178") & "|" 'Remit br is branch
                End If

                ' OrElse stops the "" comparison from running when the advice date is DBNull.
                If IsDBNull(.AdviceDate) OrElse .AdviceDate = "" Then
                    lCheck = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0199") & "|"  'Advice date is incomplete
                ElseIf CDate(.AdviceDate) < DateTime.FromOADate(DateAdd(DateInterval.Year, -1, CDate(mvarTrnDate)).ToOADate + 1) Then
                    lCheck = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0296") & "|"  'Advice date is too old
                End If

                If .ScheduleType = "" Then 'Please Select a Schedule
                    lCheck = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0505") & "|"
                Else
                    ' The schedule is checked as a debit ("DR") on the current account for all
                    ' remittance types. When this check fails, no message is added to ErrorStr
                    ' here.
                    If IsValidScheduleNumber(mvarBranchCode, .ScheduleType, mvarAcNo, "DR", RemittanceParam.All) = False Then
                        lCheck = False
                    End If
                End If
            End With

            IsValidHOPayment = lCheck

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidHOPayment", g_modName)
        End Try

    End Function

    '-------------------------------------------------------------------
    '
    ' FUNCTION: MarkDDPaid
    '
    ' PURPOSE: This function is used to mark the entry as paid
    '           in DDPAID table based on Instrument alpha and Instrument number
    '           in bRemitDetails
    '
    '-------------------------------------------------------------------
    Public Function MarkDDPaid() As Boolean

        Dim objDDPaid As New bDDPaid

        Try
            objDDPaid = New bDDPaid()

            MarkDDPaid = True

            ' The paid record combines the current transaction's account, branch, amount and date
            ' with the instrument details from RemitDetails.
            With objDDPaid
                .Acno = mvarAcNo
                .BranchCode = mvarBranchCode
                .RemitBranchCode = RemitDetails.RemBranchCode
                .AlphaCode = RemitDetails.InstrumentAlpha
                .InstrumentNumber = RemitDetails.InstrumentNumber
                .Amount = mvarAmount
                .PaidDate = mvarTrnDate

                ' Err.Raise throws, so a failed insert reaches the caller as the exception wrapped
                ' by LANVOVEXError, not as a False result.
                If .InsertUpdateRecord(DataUpdateEnum.Insert) = False Then
                    Err.Raise(-2147220503, "Solroza.Banking.CBS.CBSProc.uDailyTransactions(MarkDDPaid)", "Insert Error")
                    MarkDDPaid = False
                    GoTo ExitFXN
                End If
            End With

            objDDPaid = Nothing
            ' True is the only result that reaches the caller; a failure comes out as an
            ' exception.
            MarkDDPaid = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDDPaid", g_modName)
        End Try

ExitFXN:
    End Function
    ''' <summary>
    ''' Returns the data layer's result for moving the scroll's untallied transfer batch to the new
    ''' node or operator.
    ''' </summary>
    Public Function UpdateUnTallyTransferBatchByOprOrNode(ByVal lgBranchId As Integer, _
                              ByVal lgScrollID As Integer, ByVal lgNewNode As Integer, _
                              ByVal lgNewOpr As Integer) As Boolean

        Dim objTrans As New dDailytransactions

        Try

            objTrans = New dDailytransactions

            UpdateUnTallyTransferBatchByOprOrNode = False

            UpdateUnTallyTransferBatchByOprOrNode = objTrans.UpdateUnTallyTransferBatchByOprOrNode(lgBranchId, lgScrollID, lgNewNode, lgNewOpr)
            If UpdateUnTallyTransferBatchByOprOrNode = False Then
                ' Unlike the validation methods, this assigns ErrorStr instead of appending to it,
                ' so earlier messages are lost. The scroll ID fills the message's first
                ' placeholder.
                ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0297"), lgScrollID)
            End If

            UpdateUnTallyTransferBatchByOprOrNode = UpdateUnTallyTransferBatchByOprOrNode

            objTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnTallyTransferBatchByOprOrNode", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's DataTable for the branch, transaction date and cashier, and passes
    ''' TrnAuthoStat straight to that call.
    ''' </summary>
    Public Function GetListForMultipleDepTakenFromCashier(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal lngCashierAuto As Integer, ByRef TrnAuthoStat As TransactionAuthoriseEnum) As DataTable
        Dim objTrans As New dDailytransactions
        Try
            objTrans = New dDailytransactions
            GetListForMultipleDepTakenFromCashier = objTrans.GetListForMultipleDepTakenFromCashier(iBranchId, vTrnDate, lngCashierAuto, TrnAuthoStat)
            objTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForMultipleDepTakenFromCashier", g_modName)
        End Try
    End Function
    Public Function IsTokenInTrn() As Boolean
        Dim objTrans As New dDailytransactions
        Try
            objTrans = New dDailytransactions
            ' The check uses the current token and branch fields, so these must be set before the
            ' call.
            IsTokenInTrn = objTrans.IsTokenInTrn(mvarTokenID, mvarBranchCode)
            objTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTokenInTrn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' objTrans here is the class-level field. It is reused if already set, created if not, and set
    ''' to Nothing after each save, so the next call starts with a new instance.
    ''' </summary>
    Private Function UpdateDailyTransaction(ByVal mIndex As Integer) As Boolean
        Try
            If objTrans Is Nothing Then
                objTrans = New dDailytransactions
            End If


            ' The account type is refreshed from the account number before rsMain is filled for
            ' the row at mIndex.
            mvarAcType = gAccountType(mvarAcNo)

            FillRs(mIndex)
            UpdateDailyTransaction = objTrans.InsertUpdateRecord(rsMain)
            ' A failed save raises Trn0510, which the Catch wraps. FillProperties runs only after
            ' a successful save.
            If Not UpdateDailyTransaction Then
                Err.Raise(-2147220503, g_modName, GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0510"))
            Else
                FillProperties(mIndex)
            End If

            objTrans = Nothing

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDailyTransaction", g_modName)
        End Try
    End Function

    Public Function IsRemitBrExists(ByVal lgRemitBr As Integer) As Boolean

        Dim objBrMast As New bBranchMaster
        Try
            ' The DD limit is cleared first, so an unknown branch or an exception leaves it at 0
            ' instead of the previous branch's limit.
            RemmitBrDDIssueLmt = 0
            objBrMast = New bBranchMaster()

            With objBrMast

                ' When the branch record is found, its DD issue limit and name are kept for later
                ' checks and display. Otherwise the method returns False and both fields keep
                ' their earlier values, apart from the limit that was reset above.
                If .GetRecord(lgRemitBr) Then

                    IsRemitBrExists = True

                    RemmitBrDDIssueLmt = .DDLimit
                    mvarRefBranchName = objBrMast.Name

                    IsRemitBrExists = True
                Else
                    IsRemitBrExists = False
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRemitBrExists", g_modName)
        End Try

    End Function


End Class
