' Loads, fills and saves one limit-account row through the dLimitAccount data class, then updates
' related credit-line, security and insurance records according to the authorisation status.
' GetRecord fills rsMain and the properties, and also loads the security display list.
' InsertUpdateRecord reuses rsMain, adding a new row when inserting, and may recompute
' DrawingPower. It then calls FillRs to copy the properties into the row, saves it and reloads the
' properties. FillRs writes into rsMain.Rows(0), so rsMain must hold a row before it runs. Errors
' are rethrown through LANVOVEXError, tagged with the method and module name.
#Region "Imports"

Imports Solroza.Banking.CBS.Enums.EnumClass, Solroza.Banking.CBS.CBSData
Imports System.Data.OleDb

#End Region

Partial Public Class bLimitAccount : Inherits BusinessCommon

#Region "Member Variables"

    ''' <summary>
    ''' Module name passed to LANVOVEXError so that rethrown errors identify this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLimitAccount"

    ''' <summary>
    ''' Replaced on every GetRecord call with the security rows for the requested account and limit
    ''' number.
    ''' </summary>
    Public SecurityDataDisplayList As New DataTable

    'Added On 28/09/2015


#End Region

#Region "Instances"

    Public SecurityDataDisplayList1 As New DataTable
#End Region

    ''' <summary>
    ''' Copies every property onto the first row of rsMain. A zero numeric code, an empty string or
    ''' a Nothing date is stored as DBNull, so the column holds null rather than 0 or "". Amount,
    ''' Margin, DrawingPower, StockValue, the frequencies, Status, Authorised and Flag are written
    ''' unchanged, so a zero stays zero.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Needs at least one row in rsMain; an empty table raises an error, which the Catch
            ' rethrows.
            dr = rsMain.Rows(0)

            'fill the fields from the properties
            dr.Item("Branchcode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("AcNo") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("SecurityBaseCode") = IIf(SecurityBaseCode = 0, DBNull.Value, SecurityBaseCode)
            dr.Item("LimitNature") = IIf(LimitNature = 0, DBNull.Value, LimitNature)

            dr.Item("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
            dr.Item("CustCrLineNo") = IIf(CustCreditLineNo = 0, DBNull.Value, CustCreditLineNo)
            dr.Item("PurposeId") = IIf(PurposeId = 0, DBNull.Value, PurposeId)
            dr.Item("SchemeId") = IIf(SchemeID = 0, DBNull.Value, SchemeID)
            dr.Item("IndustryId") = IIf(IndustryID = 0, DBNull.Value, IndustryID)
            dr.Item("Amount") = Amount
            dr.Item("SanctionDate") = IIf(IsNothing(SanctionDate) = True, DBNull.Value, SanctionDate)
            dr.Item("EffectiveDate") = IIf(IsNothing(EffectiveDate) = True, DBNull.Value, EffectiveDate)
            dr.Item("RenewalDate") = IIf(IsNothing(RenewalDate) = True, DBNull.Value, RenewalDate)
            dr.Item("Margin") = MarginPercentage
            dr.Item("DrawingPower") = DrawingPower
            dr.Item("DPEffectiveDate") = IIf(IsNothing(DPEffectiveDate) = True, DBNull.Value, DPEffectiveDate)
            dr.Item("StockValue") = StockValue
            dr.Item("FileCode") = IIf(FileCode = 0, DBNull.Value, FileCode)
            dr.Item("DocumentType") = IIf(DocumentType = 0, DBNull.Value, DocumentType)
            dr.Item("DocumentValue") = IIf(DocumentValue = 0, DBNull.Value, DocumentValue)
            dr.Item("DocumentDate") = IIf(IsNothing(DocumentDate) = True, DBNull.Value, DocumentDate)
            dr.Item("DocEffectiveDate") = IIf(IsNothing(DocEffectiveDate) = True, DBNull.Value, DocEffectiveDate)
            dr.Item("DocRenewalDate") = IIf(IsNothing(DocRenewalDate) = True, DBNull.Value, DocRenewalDate)
            dr.Item("StampAmount") = IIf(StampAmount = 0, DBNull.Value, StampAmount)
            dr.Item("DocDetails") = IIf(DocDetails = "", DBNull.Value, DocDetails)
            dr.Item("StockFreq") = StockFreq
            dr.Item("StockEffectiveDate") = IIf(IsNothing(StockEffectiveDate) = True, DBNull.Value, StockEffectiveDate)

            dr.Item("StockRenewalDate") = IIf(IsNothing(StockRenewalDate) = True, DBNull.Value, StockRenewalDate)
            dr.Item("InspFreq") = InspFreq
            dr.Item("InspBy") = IIf(InspBy = "", DBNull.Value, InspBy)

            ' InspDate is stored only when IsDate accepts it; any other value becomes null instead
            ' of failing the column conversion.
            If IsDate(InspDate) Then
                dr.Item("InspDate") = InspDate
            Else
                dr.Item("InspDate") = DBNull.Value
            End If
            If IsDate(InspRenewalDate) Then
                dr.Item("InspRenewalDate") = IIf(IsNothing(InspRenewalDate) = True, DBNull.Value, InspRenewalDate)
            Else
                dr.Item("InspRenewalDate") = DBNull.Value
            End If
            dr.Item("IsChargesReg") = IIf(IsChargesReg = 0, DBNull.Value, IsChargesReg)
            dr.Item("RegistrationDate") = IIf(IsNothing(RegistrationDate) = True, DBNull.Value, RegistrationDate)
            dr.Item("ReceiptRef") = IIf(ReceiptRef = "", DBNull.Value, ReceiptRef)

            dr.Item("AuthorityNature") = IIf(AuthorityNature = "", DBNull.Value, AuthorityNature)
            dr.Item("Status") = Status
            dr.Item("Authorised") = Authorised


            dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr.Item("CorrOpr") = IIf(CorrOpr = 0, DBNull.Value, CorrOpr)
            dr.Item("CorrSpr") = IIf(CorrSpr = 0, DBNull.Value, CorrSpr)
            dr.Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            dr.Item("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
            dr.Item("CreatedOn") = IIf(IsNothing(CreatedOn) = True, DBNull.Value, CreatedOn)
            dr.Item("ModifiedOn") = IIf(IsNothing(ModifiedOn) = True, DBNull.Value, ModifiedOn)
            dr.Item("Flag") = Flag
            'Added 28/09/2015
            dr.Item("TodAtInt") = mvarTodAtInt

            dr.Item("ResolutionNo") = IIf(ResolutionNo = "", DBNull.Value, ResolutionNo)

            ' These dates go through GetDateForDB rather than the IIf null pattern used above.
            dr.Item("ResolutionDate") = GetDateForDB(ResolutionDate)


            dr.Item("ApexBankToCFALetterNo") = IIf(ApexBankToCFALetterNo = "", DBNull.Value, ApexBankToCFALetterNo)
            dr.Item("ApexBankToCFALetterDate") = GetDateForDB(ApexBankToCFALetterDate)
            dr.Item("CFAToNabardLetterNo") = IIf(CFAToNabardLetterNo = "", DBNull.Value, CFAToNabardLetterNo)
            dr.Item("CFAToNabardLetterDate") = GetDateForDB(CFAToNabardLetterDate)
            dr.Item("ReviewFreq") = ReviewFreq

            If IsDate(ReviewDate) Then
                dr.Item("ReviewDate") = IIf(IsNothing(ReviewDate) = True, DBNull.Value, ReviewDate)
            Else
                dr.Item("ReviewDate") = DBNull.Value
            End If

            If IsDate(NextReviewDate) Then
                dr.Item("NextReviewDate") = IIf(IsNothing(NextReviewDate) = True, DBNull.Value, NextReviewDate)
            Else
                dr.Item("NextReviewDate") = DBNull.Value
            End If
            ' CorrectionID and countrycode are written as they are, with no zero-to-null
            ' conversion.
            dr.Item("CorrectionID") = CorrectionID
            dr.Item("countrycode") = CountryCode

            ' The processing-charge values come straight from their backing fields.
            dr.Item("ProcessingChgPer") = mvarProcessingChgPer
            dr.Item("ProcessingChgAmt") = mvarProcessingChgAmt
            dr.Item("ProcessingChgAcNo") = mvarProcessingChgAcNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the security data collection when the object is created, before any record is
    ''' loaded.
    ''' </summary>
    Public Sub New()
        InitSecDataCollection()
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer finds a row for the account and limit number;
    ''' otherwise the function keeps its default of False. The security display list is refreshed in
    ''' both cases.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As Boolean
        Dim objDTrans As dLimitAccount
        Try
            objDTrans = New dLimitAccount()

            rsMain = objDTrans.GetRecord(pAcNo, pLimitNumber, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                ' Keeps the amount as loaded, so later code can compare it with an edited Amount.
                crOldLmtAmount = Amount

                'Populate name, alpha and currency
                Dim oAccount As New bAccounts
                ' Looks up the account's alpha code, name and currency for display.
                oAccount.GetAcAlpha_Name_Currency(pAcNo, DispAcAlpha, DispAcName, DispAcCurrency)

                GetRecord = True
            End If

            SecurityDataDisplayList = GetSecurityDataDispList(pAcNo, pLimitNumber)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objDTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the limit in the given mode. The order is load or add a row, adjust the stock and
    ''' drawing-power values, record changes, FillRs, save, and then run the follow-up status
    ''' updates. Returns the result of the last data call made.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim blnFlag As Boolean
        Dim instBSAccount As dBankParameters
        Dim intBankNature As Short
        Dim mDate As Object
        Dim blnDirectCleanSecInsert As Boolean
        Dim blnIsCleanSec As Boolean
        Dim decDPByStkValueAndMargin As Decimal
        Try

            instBSAccount = New dBankParameters
            intBankNature = instBSAccount.GetBankNature()
            ' The branch working date becomes CreatedOn for a newly added row.
            mDate = FetchWorkingDate(BranchCode)

            objDTrans = New dLimitAccount

            ' Uses Or, not OrElse, so both conditions are evaluated. GetRecord(Acno, 0) loads
            ' rsMain so that NewRow has the table's columns, and the new row is then appended.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(Acno, 0)
                CreatedOn = mDate
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If


            If UpdateMode = DataUpdateEnum.Insert Or UpdateMode = DataUpdateEnum.Update Then
                'added on 15/may/2011

                If mvarIsLimitFromFDODActivation Or IsCleanSecurity(SecurityCode, blnIsCleanSec) = True Then
                    blnDirectCleanSecInsert = True
                    If mvarIsLimitFromFDODActivation Then
                        'Changed on 9/Dec.2010
                        If intBankNature <> 10 Then StockValue = Amount
                        StockEffectiveDate = EffectiveDate
                        StockRenewalDate = RenewalDate
                        '<<<becz record shold get inserted and delete from FDTransRS and FDSetOffSBCA table
                    End If

                Else
                    ' A reversed authorisation at bank nature 10 jumps to label and skips the
                    ' drawing-power recalculation.
                    If Authorised = EnumAuthorisationStatus.Auth_Reversed And GetBankNature() = 10 Then
                        GoTo label
                    End If
                    ' Drawing power from stock less margin. For example, StockValue 100000 with
                    ' Margin 25 gives 100000 - 25000 = 75000. If Amount is 70000 and DrawingPower
                    ' is 60000, DrawingPower is raised to 75000. If Amount is 80000, it is left
                    ' unchanged.
                    decDPByStkValueAndMargin = StockValue - CDec((StockValue * MarginPercentage) / 100)
                    If decDPByStkValueAndMargin >= Amount Then
                        If DrawingPower < decDPByStkValueAndMargin Then
                            DrawingPower = decDPByStkValueAndMargin
                        End If
                    End If
                End If


            End If
label:
            If UpdateMode = DataUpdateEnum.Update Then
                ' Changes are recorded only for a modification or when UpdateDirect is set, and
                ' this happens before FillRs overwrites the row.
                If (Authorised = EnumAuthorisationStatus.Auth_Modify) Or UpdateDirect = True Then 'only In Case of Modification Reversal
                    RecordChanges()
                End If
            End If

            FillRs()

            ' objDTrans is a shared member; this makes sure it exists before the save.
            If objDTrans Is Nothing Then
                objDTrans = New dLimitAccount
            End If

            ' The data layer persists rsMain, and every follow-up step depends on this result.
            blnFlag = objDTrans.InsertUpdateRecord(rsMain)

            If blnFlag Then
                ' Refreshes the properties from the saved row before LimitNumber and the other
                ' values are used in the history entry and the status updates.
                FillProperties()
                If UpdateMode = DataUpdateEnum.Insert Then ' if after insertion
                    ' Writes a history entry whose text is "New Limit : " followed by the account
                    ' number, a backslash and the limit number.
                    ADDChangeHistory(BranchCode, "LimitAccount", "AcNo", Acno, "New Limit : " & Acno & "\" & LimitNumber, _
                                      Acno, 0, Operator_Renamed, 0, 0, EntryNode, Acno, LimitNumber, Nothing, Nothing, 0)
                    ' Each later call overwrites blnFlag, so the value returned reflects the last
                    ' update that ran, not all of them.
                    If Authorised = EnumAuthorisationStatus.Auth_Authorised Then
                        blnFlag = UpdateCustCrLineNewLimitUnAutho(Acno, CustCreditLineNo, Amount)
                        If blnDirectCleanSecInsert = False Then
                            blnFlag = objDTrans.UpdateSecurityDataStatus(Acno, LimitNumber, EnumAuthorisationStatus.Auth_Authorised, False)
                        End If
                        If blnIsCleanSec = True Then
                            blnFlag = objDTrans.UpdateInsurance_SlabStatus(Acno, LimitNumber, SecurityCode, EnumAuthorisationStatus.Auth_Authorised)
                        End If

                    End If
                    ' An unauthorised insert still updates the customer credit line, but through
                    ' the other routine, and leaves the security and insurance statuses untouched.
                    If Authorised = EnumAuthorisationStatus.UnAuthorised Then
                        blnFlag = UpdateCustCrLineNewLimitAutho(Acno, CustCreditLineNo, Amount)

                    End If

                ElseIf UpdateMode = DataUpdateEnum.Update Then  'Modification
                    ' On modification, only an authorised record updates the security and
                    ' insurance statuses. The final True passed to UpdateSecurityDataStatus
                    ' differs from the False used on insert.
                    If Authorised = EnumAuthorisationStatus.Auth_Authorised Then ''1st Record authorised empty 'rsDetail'
                        If blnDirectCleanSecInsert = False Then
                            blnFlag = objDTrans.UpdateSecurityDataStatus(Acno, LimitNumber, EnumAuthorisationStatus.Auth_Authorised, True)
                        End If
                        If blnIsCleanSec = True Then
                            blnFlag = objDTrans.UpdateInsurance_SlabStatus(Acno, LimitNumber, SecurityCode, EnumAuthorisationStatus.Auth_Authorised)
                        End If
                    End If
                End If
            End If
            objDTrans = Nothing
            Return blnFlag
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            instBSAccount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears ErrorStr and then runs both checks even when the first fails, so messages from both
    ''' can accumulate. Returns False if either check fails.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ErrorStr = ""
            IsValid = True

            If Not isValidGeneral() Then
                IsValid = False
            End If


            If Not isValidCustomerCreditLine() Then
                IsValid = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function
End Class
