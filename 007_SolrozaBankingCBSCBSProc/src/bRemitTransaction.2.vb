' Keeps one loaded remittance instrument row in rsMain and writes the object's properties back
' onto it, choosing the columns by OperationType. GetRecord loads rows through the data layer, can
' narrow them to one BC/PO account, fills the properties from what remains, and then fetches draft
' or BC details according to DDBCType. Each of the four Fill methods takes row 0 of rsMain into
' the shared dr field and writes columns for one group of operations: origination, reversal,
' cancellation and revalidation; duplicate issue; damage or lost reissue; and stop payment. Zero
' numbers and empty strings become DBNull, and RejectEntry forces the indicator to 9. Every method
' wraps its errors with LANVOVEXError, passing the method name and gModuleName, and rethrows them.
#Region "Imports"
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Utilities.ErrorHandler
Imports Solroza.Banking.CBS.CBSData

#End Region

#Region "bRemitTransaction Class"
Partial Public Class bRemitTransaction : Inherits BusinessCommon

#Region "Property Variables"
    ''' <summary>
    ''' These three public instances of related business classes are created together with the
    ''' object, and the methods below do not read them.
    ''' </summary>
    Public mTrnDailyMtlyTrans As New bDailyTransactions
    Public mRemitPara As New bRemitParameters
    Public mPOTrans As New bPayOrderTransactions
#End Region

#Region "Property Declarations"
#End Region

#Region "FillRecordSet Methods"
    ''' <summary>
    ''' Covers DD/PO origination, draft reversal authorisation, cancellation and revalidation
    ''' authorisation. The status block runs first, then the type and indicator, and the pattern,
    ''' currency and cashier columns come last for every operation.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Every Fill method edits the first row of rsMain. GetRecord must have loaded at least
            ' one row first. If there is no row, the index throws and the error is rethrown
            ' through LANVOVEXError.
            dr = rsMain.Rows(0)
            ' Only these three operations write the common instrument columns. Revalidation
            ' authorisation keeps the loaded values and changes only its status columns and the
            ' shared tail.
            If OperationType = RemitTransOperationType.DD_Origination_Payorder Or OperationType = RemitTransOperationType.DraftParty_Reversal_Authorisation Or OperationType = RemitTransOperationType.Cancellation Then

                ' A zero number or an empty string is stored as DBNull. For example, BatchNo 0
                ' writes DBNull and BatchNo 15 writes 15. IIf evaluates both branches, which does
                ' no harm here because both are plain values.
                dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                dr("BatchNo") = IIf(BatchNo = 0, DBNull.Value, BatchNo)
                dr("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                dr("DDBC") = IIf(DDBC = "", DBNull.Value, DDBC)
                dr("DraftCode") = IIf(DraftCode = 0, DBNull.Value, DraftCode)
                dr("InstrumentNumber") = IIf(InstrumentNumber = 0, DBNull.Value, InstrumentNumber)
                ' InstrumentDate and TrnDate are written as they are, with no DBNull mapping.
                dr("InstrumentDate") = InstrumentDate
                If DDBCType = RemittanceParam.DemandDraft Then
                    ' Both branches give a string, so an empty InstrumentAlpha is stored as an
                    ' empty string, not DBNull.
                    dr("InstrumentAlpha") = IIf(InstrumentAlpha = "", "", InstrumentAlpha)
                    ' DrSchNo is written only for demand drafts in origination or reversal
                    ' authorisation. Cancellation keeps the loaded scheme number.
                    If OperationType = RemitTransOperationType.DD_Origination_Payorder Then
                        dr("DrSchNo") = IIf(DrSchNo = "", DBNull.Value, DrSchNo)
                    ElseIf OperationType = RemitTransOperationType.DraftParty_Reversal_Authorisation Then
                        dr("DrSchNo") = IIf(DrSchNo = "", DBNull.Value, DrSchNo)
                    End If
                End If
                dr("TokenNo") = IIf(TokenNo = "", DBNull.Value, TokenNo)
                dr("ChargeAmount") = IIf(ChargeAmount = 0, DBNull.Value, ChargeAmount)
                dr("ChargeDebitBy") = IIf(ChargeDebitBy = 0, DBNull.Value, ChargeDebitBy)
                dr("DebitAcno") = IIf(DebitAcno = 0, DBNull.Value, DebitAcno)
                dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                dr("TrnDate") = TrnDate
                dr("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                dr("FromTable") = IIf(FromTable = "", DBNull.Value, FromTable)
            End If
            If OperationType = RemitTransOperationType.Cancellation Then

                ' Cancellation sets instrumentstatus to 2 and revalidation authorisation sets it
                ' to 4. Both set their authorised flag to 1 and record the supervisor, with 0
                ' stored as DBNull.
                dr("instrumentstatus") = 2
                dr("iscancelauthorised") = 1S
                dr("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            ElseIf OperationType = RemitTransOperationType.DDParty_Revalidation_Authorisation Then

                dr("isrevalidationauthorised") = 1S
                dr("instrumentstatus") = 4
                dr("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            End If
            ' Origination gets DraftIssued in both TrnType and indicator. Reversal authorisation
            ' gets TrnType DraftreverseAuthorised while indicator is still set to DraftIssued.
            If OperationType = RemitTransOperationType.DD_Origination_Payorder Then
                dr("TrnType") = BCPOStatusEnum.DraftIssued
            ElseIf OperationType = RemitTransOperationType.DraftParty_Reversal_Authorisation Then
                dr("TrnType") = BCPOStatusEnum.DraftreverseAuthorised
            End If
            If OperationType = RemitTransOperationType.Cancellation Then

                dr("isCancelAuthorised") = 1S
            ElseIf OperationType = RemitTransOperationType.DDParty_Revalidation_Authorisation Then

                dr("isrevalidationauthorised") = 1S
            End If
            If OperationType = RemitTransOperationType.DD_Origination_Payorder Then

                dr("indicator") = BCPOStatusEnum.DraftIssued
            ElseIf OperationType = RemitTransOperationType.DraftParty_Reversal_Authorisation Then

                dr("indicator") = BCPOStatusEnum.DraftIssued

            End If

            ' A DBNull indicator becomes 0 before the reject check. Trace: a cancellation with a
            ' loaded DBNull indicator ends at 0, and the same call with RejectEntry True ends at
            ' 9, whatever value came before.
            dr("indicator") = IIf(IsDBNull(dr("indicator")), 0, dr("indicator"))
            If Me.RejectEntry = True Then
                dr("indicator") = 9
            End If
            ' This tail runs for every OperationType that reaches FillRs, including revalidation
            ' authorisation. An empty currency code is stored as DBNull, while the rate, the
            ' amount and CashierAuto are copied unchanged.
            dr("SysCalculatedCharges") = IIf(IsDBNull(SysCalculatedCharges), 0, SysCalculatedCharges)
            dr("SysPattern") = IIf(IsDBNull(SysPattern), "", SysPattern)
            dr("SyssubPattern") = IIf(IsDBNull(SysSubPattern), "", SysSubPattern)
            dr("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            dr("CurrencyRate") = mvarCurrencyRate
            dr("CurrencyAmount") = mvarCurrencyAmount
            dr("CashierAuto") = mvarCashierAuto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the full column set whatever the OperationType and sets TrnType to
    ''' DuplicateDraftWithBc. It resets all four authorisation flags to 0, and only
    ''' DraftParty_DuplicateAuthorisation sets IsDuplicateAuthorised back to 1, so any other call
    ''' clears earlier flags on the row.
    ''' </summary>
    Private Sub FillRsForDDDuplicate()
        Try
            dr = rsMain.Rows(0)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("BatchNo") = IIf(BatchNo = 0, DBNull.Value, BatchNo)
            dr("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            dr("DDBC") = IIf(DDBC = "", DBNull.Value, DDBC)
            dr("DraftCode") = IIf(DraftCode = 0, DBNull.Value, DraftCode)
            If DDBCType = RemittanceParam.DemandDraft Then
                dr("InstrumentAlpha") = IIf(InstrumentAlpha = "", "", InstrumentAlpha)
            End If
            dr("InstrumentNumber") = IIf(InstrumentNumber = 0, DBNull.Value, InstrumentNumber)
            dr("InstrumentDate") = InstrumentDate
            ' Unlike FillRs, this also writes NewDraftCode, Crossing, both signatures and both
            ' scheme numbers.
            dr("NewDraftCode") = IIf(NewDraftCode = 0, DBNull.Value, NewDraftCode)
            dr("Crossing") = IIf(Crossing = 0, DBNull.Value, Crossing)
            dr("sign1") = IIf(Sign1 = "", DBNull.Value, Sign1)
            dr("sign2") = IIf(Sign2 = "", DBNull.Value, Sign2)
            dr("DrSchNo") = IIf(DrSchNo = "", DBNull.Value, DrSchNo)
            dr("CrSchNo") = IIf(CrSchNo = "", DBNull.Value, CrSchNo)
            dr("ChargeAmount") = IIf(ChargeAmount = 0, DBNull.Value, ChargeAmount)
            dr("ChargeDebitBy") = IIf(ChargeDebitBy = 0, DBNull.Value, ChargeDebitBy)
            dr("DebitAcno") = IIf(DebitAcno = 0, DBNull.Value, DebitAcno)
            dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            dr("TrnDate") = TrnDate
            dr("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            dr("FromTable") = IIf(FromTable = "", DBNull.Value, FromTable)
            dr("TrnType") = BCPOStatusEnum.DuplicateDraftWithBc
            dr("iscancelauthorised") = 0
            dr("isrevalidationauthorised") = 0
            dr("IsDuplicateAuthorised") = 0
            dr("IsLostAuthorised") = 0
            dr("indicator") = IIf(IsDBNull(dr("indicator")), 0, dr("indicator"))
            If OperationType = RemitTransOperationType.DraftParty_DuplicateAuthorisation Then
                dr("IsDuplicateAuthorised") = 1S
                dr("Supervisor") = IIf(IsDBNull(Supervisor), Nothing, Supervisor)
            End If
            If RejectEntry = True Then
                dr("indicator") = 9
            End If

            ' The pattern and charge columns are assigned directly, with no DBNull or default
            ' mapping.
            dr("SysPattern") = SysPattern
            dr("SysSubPattern") = SysSubPattern
            dr("SysCalculatedCharges") = SysCalculatedCharges
            dr("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            dr("CurrencyRate") = mvarCurrencyRate
            dr("CurrencyAmount") = mvarCurrencyAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRsForDDDuplicate", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The four entry operations write the instrument columns and reset the flags. The two
    ''' without-BC authorisations and the two lost authorisations only set IsLostAuthorised and the
    ''' supervisor. Any other OperationType changes only the indicator, when rejected, and the
    ''' currency columns.
    ''' </summary>
    Private Sub FillRsForDDLost()
        Try
            dr = rsMain.Rows(0)
            If OperationType = RemitTransOperationType.Damage_DD_Duplicate_With_BC Or OperationType = RemitTransOperationType.DDParty_Lost_Transaction_DuplicateEntry_Doubt Or OperationType = RemitTransOperationType.Damage_Instrument_Duplicate_With_BC Or OperationType = RemitTransOperationType.BCPO_Lost_Transaction_DuplicateEntry Then

                dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                dr("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                dr("DDBC") = IIf(DDBC = "", DBNull.Value, DDBC)
                dr("InstrumentAlpha") = IIf(InstrumentAlpha = "", "", InstrumentAlpha)
                dr("InstrumentNumber") = IIf(InstrumentNumber = 0, DBNull.Value, InstrumentNumber)
                dr("noofpages") = IIf(NoOfPages = 0, DBNull.Value, NoOfPages)
                dr("InstrumentDate") = InstrumentDate
                dr("TrnDate") = TrnDate
                dr("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)

                dr("sign1") = IIf(Sign1 = "", DBNull.Value, Sign1)
                dr("LostBranchCode") = IIf(LostBranchCode = 0, DBNull.Value, LostBranchCode)
                If DDBCType = RemittanceParam.DemandDraft Then

                    dr("InstrumentAlpha") = IIf(InstrumentAlpha = "", "", InstrumentAlpha)
                End If
                ' BatchNo is copied unchanged here, so 0 is stored as 0, not DBNull as in FillRs.
                dr("BatchNo") = BatchNo
                ' The two with-BC damage types get DraftDamageOrLostReissueWithBc. The lost-entry
                ' types get DraftDamageOrLostReissueWithoutBc and also copy Particulars into
                ' Favouring.
                If OperationType = RemitTransOperationType.Damage_DD_Duplicate_With_BC Or OperationType = RemitTransOperationType.Damage_Instrument_Duplicate_With_BC Then
                    dr("TrnType") = BCPOStatusEnum.DraftDamageOrLostReissueWithBc
                Else
                    dr("TrnType") = BCPOStatusEnum.DraftDamageOrLostReissueWithoutBc

                    dr("Favouring") = IIf(IsDBNull(Particulars), DBNull.Value, Particulars)
                End If
                dr("iscancelauthorised") = 0
                dr("isrevalidationauthorised") = 0
                dr("IsDuplicateAuthorised") = 0
                dr("IsLostAuthorised") = 0
                ' The indicator is normalised only in this entry branch. In the authorisation
                ' branches a DBNull indicator stays DBNull unless RejectEntry sets it to 9.
                dr("indicator") = IIf(IsDBNull(dr("indicator")), 0, dr("indicator"))
            ElseIf OperationType = RemitTransOperationType.Damage_DD_Duplicate_Without_BC_Authorisation Or OperationType = RemitTransOperationType.Damage_Instrument_Dulicate_Without_BC_Authorisation Then

                dr("IsLostAuthorised") = 1S
                dr("supervisor") = Supervisor
            ElseIf OperationType = RemitTransOperationType.BCPO_Lost_Transaction_Authorisation Or OperationType = RemitTransOperationType.Lost_Transaction_Authorisation_Doubt Then

                dr("IsLostAuthorised") = 1S
                dr("supervisor") = Supervisor
            End If
            If RejectEntry = True Then
                dr("indicator") = 9
            End If

            dr("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            dr("CurrencyRate") = mvarCurrencyRate
            dr("CurrencyAmount") = mvarCurrencyAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRsForDDLost", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Both stop-payment entries write the instrument columns and reset the flags, and both take
    ''' their TrnType from RemitTransOperationType.BCPO_Stop_Payment. Revoke authorisation and
    ''' revoke doubt authorisation only set IsLostAuthorised to 1 and record the supervisor.
    ''' </summary>
    Private Sub FillRsForBCPOStopPay()
        Try
            dr = rsMain.Rows(0)
            If OperationType = RemitTransOperationType.BCPO_Stop_Payment Or OperationType = RemitTransOperationType.Instrument_Stop_Payment Then

                dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                dr("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                dr("DDBC") = IIf(DDBC = "", DBNull.Value, DDBC)
                dr("InstrumentAlpha") = IIf(InstrumentAlpha = "", "", InstrumentAlpha)
                dr("InstrumentNumber") = IIf(InstrumentNumber = 0, DBNull.Value, InstrumentNumber)
                dr("InstrumentDate") = InstrumentDate
                dr("TrnDate") = TrnDate
                dr("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                dr("BatchNo") = BatchNo
                dr("TrnType") = RemitTransOperationType.BCPO_Stop_Payment
                dr("iscancelauthorised") = 0
                dr("isrevalidationauthorised") = 0
                dr("IsDuplicateAuthorised") = 0
                dr("IsLostAuthorised") = 0
                dr("indicator") = IIf(IsDBNull(dr("indicator")), 0, dr("indicator"))
            ElseIf OperationType = RemitTransOperationType.BCPO_Revoke_Stop_Payment_Authorisation Then

                dr("IsLostAuthorised") = 1S
                dr("supervisor") = Supervisor
            ElseIf OperationType = RemitTransOperationType.BCPO_Stop_payment_Revoke_Authorisation_Doubt Then

                dr("IsLostAuthorised") = 1S
                dr("supervisor") = Supervisor
            End If

            If RejectEntry = True Then
                dr("indicator") = 9
            End If

            ' The currency columns are written for every OperationType, including ones that match
            ' no branch above.
            dr("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            dr("CurrencyRate") = mvarCurrencyRate
            dr("CurrencyAmount") = mvarCurrencyAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRsForBCPOStopPay", gModuleName)
        End Try
    End Sub
#End Region

    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' The branch working date is fetched into vWorkingDate before any rows load. The function
    ''' returns True only when at least one row remains after filtering, and otherwise keeps the
    ''' default False.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pInstNo As String, ByVal pInstDate As Object, ByVal pRemitCancelType As RemittanceParam, Optional ByVal pInstAlpha As String = "", Optional ByVal pBcPOAcNo As String = "") As Boolean
        Try
            vWorkingDate = FetchWorkingDate(pBranchCode)
            ' The data layer's last argument is a whole query, so the account is not passed there.
            ' A BC/PO account in pBcPOAcNo keeps only the rows whose DraftCode is that account.
            rsMain = New dRemitTransaction().GetRecord(pBranchCode, pInstAlpha, pInstNo, pInstDate, pRemitCancelType, "")
            If pBcPOAcNo <> "" Then
                ' The loop walks backward so that RemoveAt does not shift rows it has not yet
                ' checked. Example: DraftCode values 101, DBNull and 205 with pBcPOAcNo "205" keep
                ' only the last row, because DBNull and 101 both fail the match.
                For intRow As Integer = rsMain.Rows.Count - 1 To 0 Step -1
                    If IsDBNull(rsMain.Rows(intRow)("DraftCode")) OrElse CDbl(rsMain.Rows(intRow)("DraftCode")) <> Val(pBcPOAcNo) Then rsMain.Rows.RemoveAt(intRow)
                Next
            End If
            ' FillProperties reads the remaining rows into the properties that the Fill methods
            ' later write back.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

            ' This fetch sits outside the row-count check, so it runs with the current BranchCode,
            ' InstrumentAlpha or DraftCode, InstrumentNumber as a string, and InstrumentDate. It
            ' passes pRemitCancelType through unchanged.
            If DDBCType = RemittanceParam.DemandDraft Then
                FetchDdDetails(BranchCode, InstrumentAlpha, CStr(InstrumentNumber), InstrumentDate, pRemitCancelType)
            ElseIf DDBCType = RemittanceParam.BC Then
                FetchBCDetails(BranchCode, DraftCode, CStr(InstrumentNumber), InstrumentDate, pRemitCancelType)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

End Class
#End Region
