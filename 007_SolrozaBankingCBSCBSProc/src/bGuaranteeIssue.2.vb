' Copies the first row of the rsMain table into the guarantee's properties and backing fields, so
' the rest of the class can work with typed values, not raw DataRow columns. Each column is read
' by name, and a database NULL is replaced with 0 for numbers, an empty string for text, or
' DBNull.Value for dates. Option Strict Off lets the Object returned by IIf be assigned to each
' typed member through implicit late conversion. rsMain must already hold the row before the
' method is called, and AcNo has to be set before the currency code is looked up from it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports iCBSData.DataLayer

Partial Public Class bGuaranteeIssue
	Inherits BusinessCommon
	
	''' <summary>
	''' Fills every member from one DataRow in a single pass and returns nothing. A value that
	''' cannot convert to its member's type, or a column missing from rsMain, ends the pass, leaving
	''' the members assigned before it already updated.
	''' </summary>
	Private Sub FillProperties()

        Dim dRow As DataRow
		
		' Only the first row of rsMain is read, and any further rows are ignored. This read sits
		' outside the Try, so an error from an empty table is raised directly and not wrapped by
		' LANVOVEXError.
		dRow = rsMain.Rows(0)
		' Leaving here keeps every property at its previous value, since nothing has been assigned
		' yet.
		If IsNothing(dRow) Then Exit Sub
		
		Try 
			' IIf evaluates both of its branches, so dRow(column) is always read even when the
			' value is NULL. For example, a NULL BranchCode yields 0, while a stored 12 is
			' converted and assigned as 12.
			BranchCode = IIf(IsDBNull(dRow("BranchCode")), 0, dRow("BranchCode"))
			AcNo = IIf(IsDBNull(dRow("Acno")), 0, dRow("Acno"))
			GuaranteeNo = IIf(IsDBNull(dRow("GuaranteeNo")), 0, dRow("GuaranteeNo"))
			' Date members receive DBNull.Value, not a default date, so a missing IssueDate stays
			' distinguishable from any real date.
			IssueDate = IIf(IsDBNull(dRow("IssueDate")), DBNull.Value, dRow("IssueDate"))
			Amount = IIf(IsDBNull(dRow("Amount")), 0, dRow("Amount"))
			Favouring = IIf(IsDBNull(dRow("Favouring")), "", dRow("Favouring"))
			Address = IIf(IsDBNull(dRow("Address")), "", dRow("Address"))
			Details = IIf(IsDBNull(dRow("Details")), "", dRow("Details"))
			GuaranteeType = IIf(IsDBNull(dRow("GuaranteeType")), 0, dRow("GuaranteeType"))
			LimitNo = IIf(IsDBNull(dRow("LimitNo")), 0, dRow("LimitNo"))
			CommPattern = IIf(IsDBNull(dRow("CommPattern")), 0, dRow("CommPattern"))
			Commission = IIf(IsDBNull(dRow("Commission")), 0, dRow("Commission"))
			OtherCharges = IIf(IsDBNull(dRow("OtherCharges")), 0, dRow("OtherCharges"))
			SigningAuthority = IIf(IsDBNull(dRow("SigningAuthority")), 0, dRow("SigningAuthority"))
			VoucherType = IIf(IsDBNull(dRow("VoucherType")), "", dRow("VoucherType"))
			RefNo = IIf(IsDBNull(dRow("RefNo")), "", dRow("RefNo"))
			GrntPeriodMM = IIf(IsDBNull(dRow("GrntPeriodMM")), 0, dRow("GrntPeriodMM"))
			GrntPeriodDD = IIf(IsDBNull(dRow("GrntPeriodDD")), 0, dRow("GrntPeriodDD"))
			' Some date columns are tested with IsDateNull, not IsDBNull. Keep the helper each
			' column uses when editing, because the two tests are not interchangeable here.
			EffectiveDate = IIf(IsDateNull(dRow("EffectiveDate")), DBNull.Value, dRow("EffectiveDate"))
			ExpiryDate = IIf(IsDBNull(dRow("ExpiryDate")), DBNull.Value, dRow("ExpiryDate"))
			ClaimPeriodMM = IIf(IsDBNull(dRow("ClaimPeriodMM")), 0, dRow("ClaimPeriodMM"))
			ClaimPeriodDD = IIf(IsDBNull(dRow("ClaimPeriodDD")), 0, dRow("ClaimPeriodDD"))
			ClaimExpiryDate = IIf(IsDateNull(dRow("ClaimExpiryDate")), DBNull.Value, dRow("ClaimExpiryDate"))
			Remarks = IIf(IsDBNull(dRow("Remarks")), "", dRow("Remarks"))
			SecurityRemarks = IIf(IsDBNull(dRow("SecurityRemarks")), "", dRow("SecurityRemarks"))
			Authorised = IIf(IsDBNull(dRow("Authorised")), 0, dRow("Authorised"))
			' The Operator column is read into Operator_Renamed. Keep this pairing if either name
			' changes.
			Operator_Renamed = IIf(IsDBNull(dRow("Operator")), 0, dRow("Operator"))
			Supervisor = IIf(IsDBNull(dRow("Supervisor")), 0, dRow("Supervisor"))
			GivenByOtherBank = IIf(IsDBNull(dRow("GivenByOtherBank")), 0, dRow("GivenByOtherBank"))
			OtherBankName = IIf(IsDBNull(dRow("OtherBankName")), "", dRow("OtherBankName"))
			OtherBankAcNo = IIf(IsDBNull(dRow("OtherBankAcNo")), "", dRow("OtherBankAcNo"))
			OtherBankGntNo = IIf(IsDBNull(dRow("OtherBankGntNo")), "", dRow("OtherBankGntNo"))
			OtherBankIssueDate = IIf(IsDateNull(dRow("OtherBankIssueDate")), DBNull.Value, dRow("OtherBankIssueDate"))
			OtherBankRemarks = IIf(IsDBNull(dRow("OtherBankRemarks")), "", dRow("OtherBankRemarks"))
            ' The raw number is cast to eGuaranteeStatus, so a NULL Status becomes the enum member
            ' with value 0.
            Status = CType(IIf(IsDBNull(dRow("Status")), 0, dRow("Status")), EnumClass.eGuaranteeStatus)
            CancelDate = IIf(IsDateNull(dRow("CancelDate")), DBNull.Value, dRow("CancelDate"))
			CancelReason = IIf(IsDBNull(dRow("CancelReason")), "", dRow("CancelReason"))
			CancelCharges = IIf(IsDBNull(dRow("CancelCharges")), 0, dRow("CancelCharges"))
			CancelAuthorised = IIf(IsDBNull(dRow("CancelAuthorised")), 0, dRow("CancelAuthorised"))
			CancelOperator = IIf(IsDBNull(dRow("CancelOperator")), 0, dRow("CancelOperator"))
			CancelSupervisor = IIf(IsDBNull(dRow("CancelSupervisor")), 0, dRow("CancelSupervisor"))
			RevokeDate = IIf(IsDateNull(dRow("RevokeDate")), DBNull.Value, dRow("RevokeDate"))
			RevokeReason = IIf(IsDBNull(dRow("RevokeReason")), "", dRow("RevokeReason"))
			RevokeAuthorised = IIf(IsDBNull(dRow("RevokeAuthorised")), 0, dRow("RevokeAuthorised"))
			RevokeOperator = IIf(IsDBNull(dRow("RevokeOperator")), 0, dRow("RevokeOperator"))
			RevokeSupervisor = IIf(IsDBNull(dRow("RevokeSupervisor")), 0, dRow("RevokeSupervisor"))
			RetireDate = IIf(IsDateNull(dRow("RetireDate")), DBNull.Value, dRow("RetireDate"))
			RetireReason = IIf(IsDBNull(dRow("RetireReason")), "", dRow("RetireReason"))
			PaymentBy = IIf(IsDBNull(dRow("PaymentBy")), "", dRow("PaymentBy"))
			PaymentGivenTo = IIf(IsDBNull(dRow("PaymentGivenTo")), "", dRow("PaymentGivenTo"))
			InstrumentNo = IIf(IsDBNull(dRow("InstrumentNo")), "", dRow("InstrumentNo"))
			InstrumentDate = IIf(IsDateNull(dRow("InstrumentDate")), DBNull.Value, dRow("InstrumentDate"))
			InstrumentAmount = IIf(IsDBNull(dRow("InstrumentAmount")), 0, dRow("InstrumentAmount"))
			InstFavouring = IIf(IsDBNull(dRow("InstFavouring")), "", dRow("InstFavouring"))
			RetireAuthorised = IIf(IsDBNull(dRow("RetireAuthorised")), 0, dRow("RetireAuthorised"))
			RetireOperator = IIf(IsDBNull(dRow("RetireOperator")), 0, dRow("RetireOperator"))
			RetireSupervisor = IIf(IsDBNull(dRow("RetireSupervisor")), 0, dRow("RetireSupervisor"))
			ClaimRefNo = IIf(IsDBNull(dRow("ClaimRefNo")), "", dRow("ClaimRefNo"))
			ClaimDate = IIf(IsDateNull(dRow("ClaimDate")), DBNull.Value, dRow("ClaimDate"))
			ClaimAmount = IIf(IsDBNull(dRow("ClaimAmount")), 0, dRow("ClaimAmount"))
			AppraisalDate = IIf(IsDBNull(dRow("AppraisalDate")), DBNull.Value, dRow("AppraisalDate"))
			AppraisalBy = IIf(IsDBNull(dRow("AppraisalBy")), "", dRow("AppraisalBy"))
			PassedAmount = IIf(IsDBNull(dRow("PassedAmount")), 0, dRow("PassedAmount"))
			PassedBy = IIf(IsDBNull(dRow("PassedBy")), 0, dRow("PassedBy"))
			PassDate = IIf(IsDateNull(dRow("PassDate")), DBNull.Value, dRow("PassDate"))
			ClaimRemtBy = IIf(IsDBNull(dRow("ClaimRemtBy")), "", dRow("ClaimRemtBy"))
			ClaimInstNo = IIf(IsDBNull(dRow("ClaimInstNo")), "", dRow("ClaimInstNo"))
			ClaimInstDate = IIf(IsDateNull(dRow("ClaimInstDate")), DBNull.Value, dRow("ClaimInstDate"))
			InvokeReason = IIf(IsDBNull(dRow("InvokeReason")), "", dRow("InvokeReason"))
			InvokeAuthorised = IIf(IsDBNull(dRow("InvokeAuthorised")), 0, dRow("InvokeAuthorised"))
			InvokeOperator = IIf(IsDBNull(dRow("InvokeOperator")), 0, dRow("InvokeOperator"))
			InvokeSupervisor = IIf(IsDBNull(dRow("InvokeSupervisor")), 0, dRow("InvokeSupervisor"))
			ExtendAuthorised = IIf(IsDBNull(dRow("ExtendAuthorised")), 0, dRow("ExtendAuthorised"))
			ExtendOpr = IIf(IsDBNull(dRow("ExtendOpr")), 0, dRow("ExtendOpr"))
			ExtendSpr = IIf(IsDBNull(dRow("ExtendSpr")), 0, dRow("ExtendSpr"))
			EntryNode = IIf(IsDBNull(dRow("EntryNode")), 0, dRow("EntryNode"))
			MarginPct = IIf(IsDBNull(dRow("MarginPct")), 0, dRow("MarginPct"))
			' These lines write the mvar fields directly, not through properties, so any logic in
			' a matching property setter does not run for them.
			mvarFDAcno = IIf(IsDBNull(dRow("FDAcno")), 0, dRow("FDAcno"))
			mvarIsNewFD = IIf(IsDBNull(dRow("IsNewFD")), 0, dRow("IsNewFD"))
			ExtPrdMM = IIf(IsDBNull(dRow("ExtPrdMM")), 0, dRow("ExtPrdMM"))
			ExtPrdDD = IIf(IsDBNull(dRow("ExtPrdDD")), 0, dRow("ExtPrdDD"))
			ExtClPrdMM = IIf(IsDBNull(dRow("ExtClPrdMM")), 0, dRow("ExtClPrdMM"))
			ExtClPrdDD = IIf(IsDBNull(dRow("ExtClPrdDD")), 0, dRow("ExtClPrdDD"))
			' The extension date uses the same NULL rule as the other dates and is stored straight
			' into its field.
			mvarExtendedOnDate = IIf(IsDateNull(dRow("ExtendedOnDate")), DBNull.Value, dRow("ExtendedOnDate"))
            DocPrinted = IIf(IsDBNull(dRow("DocPrinted")), 0, dRow("DocPrinted"))
            AppropAmt = IIf(IsDBNull(dRow("AppropAmt")), 0, dRow("AppropAmt"))
			mvarLastAppropDate = IIf(IsDateNull(dRow("LastAppropDate")), DBNull.Value, dRow("LastAppropDate"))
			ReferenceAcNo = IIf(IsDBNull(dRow("ReferenceAcNo")), 0, dRow("ReferenceAcNo"))
            ' gAcCurrency is called with the AcNo assigned earlier in this block, so this line
            ' must stay after that assignment. If Acno was NULL, the lookup runs with account 0.
            pCurrencyCode = gAcCurrency(AcNo)
            FurtherIdent = IIf(IsDBNull(dRow("FurtherIdent")), "", dRow("FurtherIdent"))
            ApplicableRules = IIf(IsDBNull(dRow("ApplicableRules")), 0, dRow("ApplicableRules"))
            OtherDescr = IIf(IsDBNull(dRow("OtherDescr")), "", dRow("OtherDescr"))
            ' The column names here must match the table's spelling exactly, including
            ' SenderToReceeiver, or the lookup throws and the remaining members are left unset.
            SenderToReceeiver = IIf(IsDBNull(dRow("SenderToReceeiver")), "", dRow("SenderToReceeiver"))
            Amendmentdetails = IIf(IsDBNull(dRow("Amendmentdetails")), "", dRow("Amendmentdetails"))
            ForeignInland = IIf(IsDBNull(dRow("ForeignInland")), 0, dRow("ForeignInland"))
            ' The margin amount is the last member filled, and a NULL value becomes 0 like the
            ' other amounts.
            MarginAmt = IIf(IsDBNull(dRow("MarginAmt")), 0, dRow("MarginAmt"))
			
		Catch ex As Exception
            ' Any failure inside the Try is rethrown as the exception built by LANVOVEXError,
            ' tagged with the method name and g_modName, so callers receive that exception in
            ' place of the original.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
		End Try
		
	End Sub
End Class
