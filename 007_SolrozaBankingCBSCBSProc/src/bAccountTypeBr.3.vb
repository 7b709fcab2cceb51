' Moves one branch-level account type parameter record between this object's properties and the
' first row of the DataTable held in rsMain, and on to storage through dAccountTypeBR. GetRecord
' loads that table, copies it into the properties and can add head-office parameters.
' InsertUpdateRecord works the other way: on insert it first takes a table from GetRecord and adds
' a blank row. It then copies the properties into the row with FillRs, saves, reloads the
' properties and writes a change-history entry for new records. The two lookup methods only pass
' through to the data object. rsMain is the shared state, so FillRs depends on an earlier load or
' added row.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Partial Public Class bAccountTypeBr
	Inherits BusinessCommon
    Implements IDisposable
#Region "Private mehtods"

	''' <summary>
	''' Copies the properties into row 0 of rsMain, the row that InsertUpdateRecord saves. Most
	''' numeric values of 0 and string values of "" are stored as DBNull, and dates go through
	''' IsDateNull. In the saved row a zero therefore cannot be told apart from an unset value:
	''' CreditInterestRate 0 is stored as NULL, while 7.5 is stored as 7.5.
	''' </summary>
	Private Sub FillRs()
		Try
			' Returns quietly with no error when there is no table or no row. If neither GetRecord
			' nor the insert path has filled rsMain, the property values never reach the row.
			If IsNothing(rsMain) Then Exit Sub
			If rsMain.Rows.Count <= 0 Then Exit Sub
            With rsMain.Rows.Item(0)
                ' With Option Strict Off, IIf returns Object, so either DBNull.Value or the number
                ' can be put into the cell. Both arguments of IIf are evaluated on every call.
                .Item("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
                .Item("Code") = IIf(Me.Code = 0, DBNull.Value, Me.Code)
                ' CurrencyCode is written as it is, so an empty currency code is stored as an
                ' empty string, not NULL.
                .Item("CurrencyCode") = Me.CurrencyCode
                .Item("ProductCode") = IIf(Me.ProductCode = 0, DBNull.Value, Me.ProductCode)
                .Item("MinimumProductDay") = IIf(Me.MinimumProductDay = 0, DBNull.Value, Me.MinimumProductDay)
                .Item("ClearNetBalance") = IIf(Me.ClearNetBalance = 0, DBNull.Value, Me.ClearNetBalance)
                .Item("AgainstClearing") = IIf(Me.AgainstClearing = 0, DBNull.Value, Me.AgainstClearing)
                ' The Roundoff column is filled from the field mvarProductRoundOff, not from a
                ' property, but it still follows the zero-to-NULL rule.
                .Item("Roundoff") = IIf(Me.mvarProductRoundOff = 0, DBNull.Value, Me.mvarProductRoundOff)
                .Item("LastAccountNumber") = IIf(Me.LastAccountNumber = 0, DBNull.Value, Me.LastAccountNumber)
                .Item("TODoption") = IIf(Me.TODoption = 0, DBNull.Value, Me.TODoption)
                .Item("ClearingOption") = IIf(Me.ClearingOption = 0, DBNull.Value, Me.ClearingOption)
                .Item("WithdrawalPassing") = IIf(Me.WithdrawalPassing = 0, DBNull.Value, Me.WithdrawalPassing)
                .Item("CreditInterestRate") = IIf(Me.CreditInterestRate = 0, DBNull.Value, Me.CreditInterestRate)
                .Item("MinCreditInterestRate") = IIf(Me.MinCreditInterestRate = 0, DBNull.Value, Me.MinCreditInterestRate)
                .Item("MaxCreditInterestRate") = IIf(Me.MaxCreditInterestRate = 0, DBNull.Value, Me.MaxCreditInterestRate)
                .Item("CreditInterestRoundOff") = IIf(Me.CreditInterestRoundOff = 0, DBNull.Value, Me.CreditInterestRoundOff)
                .Item("MinInterestTopay") = IIf(Me.MinInterestTopay = 0, DBNull.Value, Me.MinInterestTopay)
                .Item("DebitInterestRate") = IIf(Me.DebitInterestRate = 0, DBNull.Value, Me.DebitInterestRate)
                .Item("MinDebitInterestRate") = IIf(Me.MinDebitInterestRate = 0, DBNull.Value, Me.MinDebitInterestRate)
                .Item("MaxDebitInterestRate") = IIf(Me.MaxDebitInterestRate = 0, DBNull.Value, Me.MaxDebitInterestRate)
                .Item("DebitInterestRoundOff") = IIf(Me.DebitInterestRoundOff = 0, DBNull.Value, Me.DebitInterestRoundOff)
                .Item("DebitInterestTocharge") = IIf(Me.DebitInterestTocharge = 0, DBNull.Value, Me.DebitInterestTocharge)
                .Item("MinDebitInterestTocharge") = IIf(Me.MinDebitInterestTocharge = 0, DBNull.Value, Me.MinDebitInterestTocharge)
                .Item("AgainstClgInterestRate") = IIf(Me.AgainstClgInterestRate = 0, DBNull.Value, Me.AgainstClgInterestRate)
                .Item("minAgainstClgRate") = IIf(Me.minAgainstClgRate = 0, DBNull.Value, Me.minAgainstClgRate)
                .Item("maxAgainstClgRate") = IIf(Me.maxAgainstClgRate = 0, DBNull.Value, Me.maxAgainstClgRate)
                .Item("AgainstClgInterestTocharge") = IIf(Me.AgainstClgInterestTocharge = 0, DBNull.Value, Me.AgainstClgInterestTocharge)
                .Item("MinAgainstClgInterestTocharge") = IIf(Me.MinAgainstClgInterestTocharge = 0, DBNull.Value, Me.MinAgainstClgInterestTocharge)
                .Item("PenalInterestRate") = IIf(Me.PenalInterestRate = 0, DBNull.Value, Me.PenalInterestRate)
                .Item("minPenalRate") = IIf(Me.minPenalRate = 0, DBNull.Value, Me.minPenalRate)
                .Item("maxPenalRate") = IIf(Me.maxPenalRate = 0, DBNull.Value, Me.maxPenalRate)
                .Item("PenalInterestTocharge") = IIf(Me.PenalInterestTocharge = 0, DBNull.Value, Me.PenalInterestTocharge)
                .Item("MinPenalInterestTocharge") = IIf(Me.MinPenalInterestTocharge = 0, DBNull.Value, Me.MinPenalInterestTocharge)
                .Item("InterestApplyDays") = IIf(Me.InterestApplyDays = 0, DBNull.Value, Me.InterestApplyDays)
                ' Date columns are tested with IsDateNull instead of a comparison with 0, so only
                ' a date that IsDateNull reports as empty becomes NULL.
                .Item("NextInterestDueDate") = IIf(IsDateNull(Me.NextInterestDueDate), DBNull.Value, Me.NextInterestDueDate)
                .Item("TaxRateOnInterestRate") = IIf(Me.TaxRateOnInterestRate = 0, DBNull.Value, Me.TaxRateOnInterestRate)
                .Item("TaxRateOnInterestAmount") = IIf(Me.TaxRateOnInterestAmount = 0, DBNull.Value, Me.TaxRateOnInterestAmount)
                .Item("AcountClosingCharges") = IIf(Me.AcountClosingCharges = 0, DBNull.Value, Me.AcountClosingCharges)
                .Item("MinimumBalance") = IIf(Me.MinimumBalance = 0, DBNull.Value, Me.MinimumBalance)
                .Item("ChargesAppliedDate") = IIf(IsDateNull(Me.ChargesAppliedDate), DBNull.Value, Me.ChargesAppliedDate)
                .Item("Int7Cumm") = IIf(Me.Int7Cumm = 0, DBNull.Value, Me.Int7Cumm)
                .Item("Live") = IIf(Me.Live = 0, DBNull.Value, Me.Live)
                ' String columns use "" as their empty marker, so an empty ChargesType is stored
                ' as NULL.
                .Item("ChargesType") = IIf(Me.ChargesType = "", DBNull.Value, Me.ChargesType)
                .Item("FreeLeafs") = IIf(Me.FreeLeafs = 0, DBNull.Value, Me.FreeLeafs)
                .Item("ChargePerLeafs") = IIf(Me.ChargePerLeafs = 0, DBNull.Value, Me.ChargePerLeafs)
                .Item("ChargeMinBalance") = IIf(Me.ChargeMinBalance = "", DBNull.Value, Me.ChargeMinBalance)
                .Item("NoofMonthForCharges") = IIf(Me.NoofMonthForCharges = 0, DBNull.Value, Me.NoofMonthForCharges)
                .Item("ChargesCutOffDate") = IIf(IsDateNull(Me.ChargesCutOffDate), DBNull.Value, Me.ChargesCutOffDate)
                .Item("InterestRatePattern") = IIf(Me.InterestRatePattern = 0, DBNull.Value, Me.InterestRatePattern)
                .Item("HolidayInterest") = IIf(Me.HolidayInterest = 0, DBNull.Value, Me.HolidayInterest)
                .Item("InterestAfterMaturity") = IIf(Me.InterestAfterMaturity = 0, DBNull.Value, Me.InterestAfterMaturity)
                .Item("NoOfPartWithdrawal") = IIf(Me.NoOfPartWithdrawal = 0, DBNull.Value, Me.NoOfPartWithdrawal)
                .Item("MinAmountWithdrawal") = IIf(Me.MinAmountWithdrawal = 0, DBNull.Value, Me.MinAmountWithdrawal)
                .Item("InMultipleOfAmount") = IIf(Me.InMultipleOfAmount = 0, DBNull.Value, Me.InMultipleOfAmount)
                .Item("MaxAmountPartWithdrawal") = IIf(Me.MaxAmountPartWithdrawal = 0, DBNull.Value, Me.MaxAmountPartWithdrawal)
                .Item("ReceiptNumber") = IIf(Me.ReceiptNumber = 0, DBNull.Value, Me.ReceiptNumber)
                .Item("ReceiptAlpha") = IIf(Me.ReceiptAlpha = "", DBNull.Value, Me.ReceiptAlpha)
                .Item("PassBookCharges") = IIf(Me.PassBookCharges = 0, DBNull.Value, Me.PassBookCharges)
                .Item("GLAcForPBCharges") = IIf(Me.GLAcForPBCharges = 0, DBNull.Value, Me.GLAcForPBCharges)
                .Item("PBChargesAmt") = IIf(Me.PBChargesAmt = 0, DBNull.Value, Me.PBChargesAmt)
                .Item("CrCashTrnsLimit") = IIf(Me.CrCashTrnsLimit = 0, DBNull.Value, Me.CrCashTrnsLimit)
                .Item("CrOtherLimit") = IIf(Me.CrOtherLimit = 0, DBNull.Value, Me.CrOtherLimit)
                .Item("DrCashTrnsLimit") = IIf(Me.DrCashTrnsLimit = 0, DBNull.Value, Me.DrCashTrnsLimit)
                .Item("DrOtherLimit") = IIf(Me.DrOtherLimit = 0, DBNull.Value, Me.DrOtherLimit)
                .Item("TaxRateOnDrInterest") = IIf(Me.TaxRateOnDrInterest = 0, DBNull.Value, Me.TaxRateOnDrInterest)
                .Item("TDSRateOnCrInterest") = IIf(Me.TDSRateOnCrInterest = 0, DBNull.Value, Me.TDSRateOnCrInterest)
                ' The three first-entry flags are written without any NULL mapping, so a false or
                ' zero flag is stored as a value.
                .Item("FirstEntryCashAllowed") = Me.FirstEntryCashAllowed
                .Item("FirstEntryClgAllowed") = Me.FirstEntryClgAllowed
                .Item("FirstEntryTrfAllowed") = Me.FirstEntryTrfAllowed
                .Item("MinFirstEntryCashAmt") = IIf(Me.MinFirstEntryCashAmt = 0, DBNull.Value, Me.MinFirstEntryCashAmt)
                .Item("MinFirstEntryClgAmt") = IIf(Me.MinFirstEntryClgAmt = 0, DBNull.Value, Me.MinFirstEntryClgAmt)
                .Item("MinFirstEntryTrfAmt") = IIf(Me.MinFirstEntryTrfAmt = 0, DBNull.Value, Me.MinFirstEntryTrfAmt)
                .Item("AllowIntOnPartMth") = IIf(Me.AllowIntOnPartMth = 0, DBNull.Value, Me.AllowIntOnPartMth)
                .Item("StartingDate") = IIf(IsDateNull(Me.StartingDate), DBNull.Value, Me.StartingDate)
                .Item("EndingDate") = IIf(IsDateNull(Me.EndingDate), DBNull.Value, Me.EndingDate)
                ' From here down to LateIntApplicable and the other mvar fields, values are copied
                ' directly, so 0 is stored as 0, not NULL.
                .Item("MaximumProductDay") = Me.mvarMaximumProductDay
                .Item("IntroducerReqd") = Me.mvarIntroducerReqd
                .Item("MaxLimitAmount") = Me.mvarMaxLimitAllowedPerAc
                .Item("MinLimitAmount") = Me.mvarMinLimitAllowedPerAc
                .Item("TODAllowed") = Me.mvarTODAllowed
                .Item("MaxLimitPeriodDays") = Me.mvarMaxLimitPeriodDays
                .Item("MinLimitAmt") = Me.mvarMinLimitAmt
                .Item("MaxLimitAmt") = Me.mvarMaxLimitAmt
                .Item("MinBalanceWithChqBook") = Me.mvarMinBalanceWithChqBook
                .Item("LateIntApplicable") = Me.mvarLateIntApplicable
                .Item("LateIntRoundOff") = Me.mvarLateIntRoundOff
                .Item("MinLateInterest") = Me.mvarMinLateInterest
                .Item("ApplyLateIntOn") = Me.mvarApplyLateIntOn
                .Item("LateIntAcno") = Me.mvarLateIntAcno
                .Item("ReceivableAccounting") = Me.mvarReceivableAccounting
                .Item("ChargesPayableAccount") = Me.mvarChargesPayableAccount
                .Item("PenalPayableAccount") = Me.mvarPenalPayableAccount
                .Item("CreatePartyVoucher") = Me.mvarCreatePartyVoucher
                .Item("ReceivableEntry") = Me.mvarReceivableEntry
                .Item("ReceivedCPI") = Me.mvarReceivedCPI
                .Item("CheckTDBalForChg") = Me.mvarCheckTDBalForChg
                .Item("TDBalanceForMinBal") = Me.mvarTDBalanceForMinBal
                .Item("PassUnderDisWithLimit") = Me.mvarPassUnderDisWithLimit
                ' These six columns test with <= 0, so negative values also become NULL. For
                ' example, mvarIsForMobile of -1 is stored as NULL, while 1 is kept.
                .Item("PassbookPrintingAllow") = IIf(Me.mvarPassbookPrintingAllow <= 0, DBNull.Value, Me.mvarPassbookPrintingAllow)
                .Item("MinBalForIntCal") = IIf(Me.mvarMinBalForIntCal <= 0, DBNull.Value, Me.mvarMinBalForIntCal)
                .Item("IsForMobile") = IIf(Me.mvarIsForMobile <= 0, DBNull.Value, Me.mvarIsForMobile)
                .Item("CalcMinBalChgAcClose") = IIf(Me.mvarCalcMinBalChgAcClose <= 0, DBNull.Value, Me.mvarCalcMinBalChgAcClose)
                .Item("CalcAvgBalChgAcClose") = IIf(Me.mvarCalcAvgBalChgAcClose <= 0, DBNull.Value, Me.mvarCalcAvgBalChgAcClose)
                .Item("NominalMemberLoanLimit") = IIf(Me.mvarNominalMemberLoanLimit <= 0, DBNull.Value, Me.mvarNominalMemberLoanLimit)
                ' The direct copy resumes here; only SBCAIntLastProvisionDate, below, again maps
                ' an empty date to NULL.
                .Item("minbalchgtype") = Me.mvarminbalchgtype
                .Item("MinDueInstalmentPartWithdrawal") = Me.mvarMinDueInstalmentPartWithdrawal
                .Item("SBCAIntLastProvisionDate") = IIf(IsDateNull(Me.SBCAIntLastProvisionDate), DBNull.Value, Me.SBCAIntLastProvisionDate)
                .Item("SBCAIntProvisionAmt") = Me.mvarSBCAIntProvisionAmt
                .Item("IntAsPerRepaySch") = Me.mvarIntAsPerRepaySch
                .Item("AllowTrnWithoutChqNo") = Me.mvarAllowTrnWithoutChqNo
                .Item("CalcPeriodicChargeAcClose") = Me.mvarCalcPeriodicChargeAcClose
                .Item("ChkFolioForSBInt") = Me.mvarChkFolioForSBInt
                .Item("MaxFolioForSBInt") = Me.mvarMaxFolioForSBInt
                .Item("IntroEligiblePeriod") = Me.IntroEligiblePeriod
            End With
		Catch Excep As Exception
			' Every failure is wrapped by LANVOVEXError with the method and module name and thrown
			' again. Callers never get False for an error.
			Throw LANVOVEXError(Excep, "FillRs", gModuleName)
		End Try
	End Sub


#End Region

#Region "Public Methods"
    ''' <summary>
    ''' This function checks whether requested record exists or not. 
    ''' It will supply parameter values in private vairables if record exists in table.
    ''' </summary>
    ''' <param name="AccountTypeID">Unique Key</param>
    ''' <param name="BranchID">Unique Key</param>
    ''' <returns>True or False</returns>
    ''' <remarks>This funtcion sets parameter of HO through method "SetHOParameters"</remarks>

    Public Function GetRecord(ByRef AccountTypeID As Short, ByRef BranchID As Integer, ByVal CurrencyCode As String, Optional ByVal blnIsHoParaReq As Boolean = True) As Boolean
        ' Returns False when no row matches, because the function result is never assigned in that
        ' case. The ByRef arguments are not changed here.
        Try
            Dim dataObj As New dAccountTypeBR()
            ' rsMain is replaced even when the lookup returns no rows, which leaves a table whose
            ' row count makes a later FillRs exit at once.
            rsMain = dataObj.GetRecord(AccountTypeID, BranchID, CurrencyCode, Nothing)
            ' Row count is an Integer; with Option Strict Off any nonzero count converts to True.
            If rsMain.Rows.Count Then     'check if the requested record exists
                ' This must run before SetHOParameters, because Me.Code and Me.CurrencyCode, which
                ' that call takes as arguments, are read from the loaded row here.
                FillProperties()        'If record exists, load into private variables
                GetRecord = True
                ' Callers that pass False get only the branch row, without the head-office values.
                If blnIsHoParaReq Then SetHOParameters(Me.Code, Me.CurrencyCode) 'Set HO inherited Parameters  
            End If
            dataObj = Nothing
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' This function Inserts new record if It is insert call otherwise update existing record.
    ''' Values entered in public variables are used to update record in Table
    ''' </summary>
    ''' <param name="UpdateMode">1 means Insert new record , 2 means update exiting record</param>
    ''' <returns>True or False</returns>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        ' The order matters. The insert path sets up rsMain, RecordChanges runs before FillRs
        ' overwrites the row, and the save follows. FillProperties then re-reads the row, and
        ' history is written last for inserts only. The result is whatever the data object's save
        ' returns.
        Try
            Dim dataObj As New dAccountTypeBR()
            ' Guarantees a non-null table for the steps below. An empty new table alone still
            ' makes FillRs do nothing.
            If IsNothing(rsMain) Then rsMain = New DataTable()
            Dim rsNew As DataRow
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with the table returned for account type 0, the current branch
                ' and an empty currency code. The blank row added next takes that table's columns.
                ' The default blnIsHoParaReq of True is used.
                GetRecord(0, BranchCode, "")
                rsNew = rsMain.NewRow()
                rsMain.Rows.Add(rsNew)
            End If
            ' Called only for Modify, while rsMain still holds the values read by the earlier
            ' GetRecord, before FillRs writes the new property values into it.
            If Me.AddEdit = Enums.EnumClass.AcAddEditEnum.Modify Then RecordChanges()
            FillRs()
            InsertUpdateRecord = dataObj.InsertUpdateRecord(rsMain)
            ' Reloads the properties from the row after the save, so the object reflects what was
            ' written, including columns stored as NULL by FillRs.
            FillProperties()
            ' History is recorded only for inserts; updates rely on RecordChanges above.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                Dim objCurrency As New bCurrency()
                Dim numCurrCode As Integer
                ' If the currency lookup fails, numCurrCode keeps its default of 0 and that 0 is
                ' passed to ADDChangeHistory.
                If objCurrency.GetRecord(CurrencyCode) = True Then
                    numCurrCode = objCurrency.NumCode
                End If
                objCurrency = Nothing
                ' The text is built as branch-code-currency; for example, branch 12, code 5 and
                ' currency "INR" give "New Account Type Branch 12-5-INR". LastCorrectionOpr is
                ' passed in two argument positions and CorrectedNode is narrowed with CShort.
                ADDChangeHistory(Me.BranchCode, "AccountTypeBranchParameters", "Code", CType(Me.Code, String), "New Account Type Branch " & BranchCode & "-" & (Me.Code) & "-" & Me.CurrencyCode, Me.Code, 0, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(Me.CorrectedNode), numCurrCode, 0, Nothing, Nothing, 0)
            End If
            dataObj = Nothing
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Holds no state and does not touch rsMain; it returns whatever number the data object
    ''' computes for the receipt prefix, branch and account type.
    ''' </summary>
    Public Function GetNextFDRNoForAlpha(ByVal pReceiptAlpha As String, ByVal pBranchCode As Integer, ByVal pAcType As Integer) As Integer
        Try
            Dim dataObj As New dAccountTypeBR()
            GetNextFDRNoForAlpha = dataObj.GetNextFDRNoForAlpha(pReceiptAlpha, pBranchCode, pAcType)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetNextFDRNoForAlpha", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data object's table directly. vWorkingDate is passed as Object without checks,
    ''' and customerBaseType defaults to 0 when it is omitted.
    ''' </summary>
    Public Function GetValidListForAcOpening(ByVal pBranchId As Integer, ByVal vWorkingDate As Object, Optional ByVal customerBaseType As Int16 = 0) As DataTable
        Try
            Dim dataObj As New dAccountTypeBR()
            ' Nothing is passed as the third argument, as GetRecord does for its fourth.
            Return dataObj.GetValidListForAcOpening(pBranchId, vWorkingDate, Nothing, customerBaseType)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetValidListForAcOpening", gModuleName)
        End Try
    End Function
#End Region
End Class
