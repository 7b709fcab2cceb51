' Moves one bank guarantee record between a data row and this object's properties. GetRecord loads
' the row through dGuaranteeIssue into the shared rsMain table and copies it into the properties.
' For deferred payment guarantees it also loads the repayment schedule and flattens it into
' DPGRepaySchd. GetRecordByGuaranteeNo first looks up the account number for a guarantee number
' and then calls GetRecord. FillRs goes the other way, writing the properties back into the first
' row of rsMain, so rsMain must already hold a row, for example from an earlier GetRecord.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so any wrapped exception names both this class
    ''' and the failing method.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGuaranteeIssue"


    ''' <summary>
    ''' Copies every property into row 0 of rsMain. Most numeric fields equal to zero and string
    ''' fields equal to "" are written as DBNull, so a real zero cannot be stored. For example,
    ''' Amount = 0 gives a null Amount column, while Amount = 5000 stores 5000. Dates go through
    ''' GetDateForDB.
    ''' </summary>
    Private Sub FillRs()
        Dim lRow As DataRow
        lRow = rsMain.Rows(0)
        If IsNothing(lRow) Then Exit Sub
        Try
            ' IIf returns Object and evaluates both branches, so the column receives either
            ' DBNull.Value or the boxed property value, with no short-circuiting.
            lRow("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            lRow("Acno") = IIf(AcNo = 0, DBNull.Value, AcNo)
            ' GuaranteeNo is written as it stands, with no zero-to-null mapping, unlike the
            ' surrounding numeric columns.
            lRow("GuaranteeNo") = GuaranteeNo
            lRow("IssueDate") = GetDateForDB(IssueDate)
            lRow("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            lRow("Favouring") = IIf(Favouring = "", DBNull.Value, Favouring)
            lRow("Address") = IIf(Address = "", DBNull.Value, Address)
            lRow("Details") = IIf(Details = "", DBNull.Value, Details)
            lRow("GuaranteeType") = IIf(GuaranteeType = 0, DBNull.Value, GuaranteeType)
            lRow("LimitNo") = IIf(LimitNo = 0, DBNull.Value, LimitNo)
            lRow("CommPattern") = IIf(CommPattern = 0, DBNull.Value, CommPattern)
            lRow("Commission") = IIf(Commission = 0, DBNull.Value, Commission)
            lRow("OtherCharges") = IIf(OtherCharges = 0, DBNull.Value, OtherCharges)
            lRow("SigningAuthority") = IIf(SigningAuthority = 0, DBNull.Value, SigningAuthority)
            lRow("VoucherType") = IIf(VoucherType = "", DBNull.Value, VoucherType)
            lRow("RefNo") = IIf(RefNo = "", DBNull.Value, RefNo)
            lRow("GrntPeriodMM") = IIf(GrntPeriodMM = 0, DBNull.Value, GrntPeriodMM)
            lRow("GrntPeriodDD") = IIf(GrntPeriodDD = 0, DBNull.Value, GrntPeriodDD)
            lRow("EffectiveDate") = GetDateForDB(EffectiveDate)
            lRow("ExpiryDate") = GetDateForDB(ExpiryDate)
            lRow("ClaimPeriodMM") = IIf(ClaimPeriodMM = 0, DBNull.Value, ClaimPeriodMM)
            lRow("ClaimPeriodDD") = IIf(ClaimPeriodDD = 0, DBNull.Value, ClaimPeriodDD)
            lRow("ClaimExpiryDate") = GetDateForDB(ClaimExpiryDate)
            lRow("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            lRow("SecurityRemarks") = IIf(SecurityRemarks = "", DBNull.Value, SecurityRemarks)
            ' Authorised, Status and the Cancel, Revoke and Retire authorisation flags are stored
            ' unchanged, so a zero or empty value is kept rather than turned into null.
            lRow("Authorised") = Authorised
            lRow("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            lRow("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            lRow("GivenByOtherBank") = IIf(GivenByOtherBank = 0, DBNull.Value, GivenByOtherBank)
            lRow("OtherBankName") = IIf(OtherBankName = "", DBNull.Value, OtherBankName)
            lRow("OtherBankAcNo") = IIf(OtherBankAcNo = "", DBNull.Value, OtherBankAcNo)
            lRow("OtherBankGntNo") = IIf(OtherBankGntNo = "", DBNull.Value, OtherBankGntNo)
            lRow("OtherBankIssueDate") = GetDateForDB(OtherBankIssueDate)
            lRow("OtherBankRemarks") = IIf(OtherBankRemarks = "", DBNull.Value, OtherBankRemarks)
            lRow("Status") = Status
            lRow("CancelDate") = GetDateForDB(CancelDate)
            lRow("CancelReason") = IIf(CancelReason = "", DBNull.Value, CancelReason)
            lRow("CancelCharges") = IIf(CancelCharges = 0, DBNull.Value, CancelCharges)
            lRow("CancelAuthorised") = CancelAuthorised
            lRow("CancelOperator") = IIf(CancelOperator = 0, DBNull.Value, CancelOperator)
            lRow("CancelSupervisor") = IIf(CancelSupervisor = 0, DBNull.Value, CancelSupervisor)
            lRow("RevokeDate") = GetDateForDB(RevokeDate)
            lRow("RevokeReason") = IIf(RevokeReason = "", DBNull.Value, RevokeReason)
            lRow("RevokeAuthorised") = RevokeAuthorised
            lRow("RevokeOperator") = IIf(RevokeOperator = 0, DBNull.Value, RevokeOperator)
            lRow("RevokeSupervisor") = IIf(RevokeSupervisor = 0, DBNull.Value, RevokeSupervisor)
            lRow("RetireDate") = GetDateForDB(RetireDate)
            lRow("RetireReason") = IIf(RetireReason = "", DBNull.Value, RetireReason)
            lRow("PaymentBy") = IIf(PaymentBy = "", DBNull.Value, PaymentBy)
            lRow("PaymentGivenTo") = IIf(PaymentGivenTo = "", DBNull.Value, PaymentGivenTo)
            lRow("InstrumentNo") = IIf(InstrumentNo = "", DBNull.Value, InstrumentNo)
            lRow("InstrumentDate") = GetDateForDB(InstrumentDate)
            lRow("InstrumentAmount") = IIf(InstrumentAmount = 0, DBNull.Value, InstrumentAmount)
            lRow("InstFavouring") = IIf(InstFavouring = "", DBNull.Value, InstFavouring)
            lRow("RetireAuthorised") = RetireAuthorised
            lRow("RetireOperator") = IIf(RetireOperator = 0, DBNull.Value, RetireOperator)
            lRow("RetireSupervisor") = IIf(RetireSupervisor = 0, DBNull.Value, RetireSupervisor)
            lRow("ClaimRefNo") = IIf(ClaimRefNo = "", DBNull.Value, ClaimRefNo)
            ' ClaimDate is the only date column that uses IsDateNull instead of GetDateForDB. It
            ' stores the raw ClaimDate unless that check reports a null date.
            lRow("ClaimDate") = IIf(IsDateNull(ClaimDate) = False, ClaimDate, System.DBNull.Value)
            lRow("ClaimAmount") = IIf(ClaimAmount = 0, DBNull.Value, ClaimAmount)
            lRow("AppraisalDate") = GetDateForDB(AppraisalDate)
            lRow("AppraisalBy") = IIf(AppraisalBy = "", DBNull.Value, AppraisalBy)
            lRow("PassedAmount") = IIf(PassedAmount = 0, DBNull.Value, PassedAmount)
            lRow("PassedBy") = IIf(PassedBy = 0, DBNull.Value, PassedBy)
            lRow("PassDate") = GetDateForDB(PassDate)
            lRow("ClaimRemtBy") = IIf(ClaimRemtBy = "", DBNull.Value, ClaimRemtBy)
            lRow("ClaimInstNo") = IIf(ClaimInstNo = "", DBNull.Value, ClaimInstNo)
            lRow("ClaimInstDate") = GetDateForDB(ClaimInstDate)
            lRow("InvokeReason") = IIf(InvokeReason = "", DBNull.Value, InvokeReason)
            lRow("InvokeAuthorised") = IIf(InvokeAuthorised = 0, DBNull.Value, InvokeAuthorised)
            lRow("InvokeOperator") = IIf(InvokeOperator = 0, DBNull.Value, InvokeOperator)
            lRow("InvokeSupervisor") = IIf(InvokeSupervisor = 0, DBNull.Value, InvokeSupervisor)
            lRow("ExtendAuthorised") = IIf(ExtendAuthorised = 0, DBNull.Value, ExtendAuthorised)
            lRow("ExtendOpr") = IIf(ExtendOpr = 0, DBNull.Value, ExtendOpr)
            lRow("ExtendSpr") = IIf(ExtendSpr = 0, DBNull.Value, ExtendSpr)
            lRow("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            lRow("MarginPct") = IIf(MarginPct = 0, DBNull.Value, MarginPct)
            ' FDAcno, IsNewFD, ExtendedOnDate and LastAppropDate are read from the mvar-prefixed
            ' members rather than from property names.
            lRow("FDAcno") = IIf(mvarFDAcno = 0, DBNull.Value, mvarFDAcno)
            lRow("IsNewFD") = IIf(mvarIsNewFD = 0, DBNull.Value, mvarIsNewFD)
            lRow("ExtPrdMM") = IIf(ExtPrdMM = 0, DBNull.Value, ExtPrdMM)
            lRow("ExtPrdDD") = IIf(ExtPrdDD = 0, DBNull.Value, ExtPrdDD)
            lRow("ExtClPrdMM") = IIf(ExtClPrdMM = 0, DBNull.Value, ExtClPrdMM)
            lRow("ExtClPrdDD") = IIf(ExtClPrdDD = 0, DBNull.Value, ExtClPrdDD)
            lRow("ExtendedOnDate") = GetDateForDB(mvarExtendedOnDate)
            lRow("DocPrinted") = IIf(DocPrinted = 0, DBNull.Value, DocPrinted)
            lRow("AppropAmt") = IIf(AppropAmt = 0, DBNull.Value, AppropAmt)
            lRow("LastAppropDate") = GetDateForDB(mvarLastAppropDate)
            lRow("ReferenceAcNo") = IIf(ReferenceAcNo = 0, DBNull.Value, ReferenceAcNo)
            lRow("FurtherIdent") = IIf(FurtherIdent = "", DBNull.Value, FurtherIdent)
            lRow("ApplicableRules") = IIf(ApplicableRules = 0, DBNull.Value, ApplicableRules)
            lRow("OtherDescr") = IIf(OtherDescr = "", DBNull.Value, OtherDescr)
            lRow("SenderToReceeiver") = IIf(SenderToReceeiver = "", DBNull.Value, SenderToReceeiver)
            lRow("Amendmentdetails") = IIf(Amendmentdetails = "", DBNull.Value, Amendmentdetails)
            lRow("ForeignInland") = IIf(ForeignInland = 0, DBNull.Value, ForeignInland)
            lRow("MarginAmt") = IIf(MarginAmt = 0, DBNull.Value, MarginAmt)

        Catch ex As Exception
            ' Rethrows the exception wrapped with the method and module names. The row may already
            ' be partly filled when this happens.
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when dGuaranteeIssue returns at least one row. When no row is found, the
    ''' function keeps its default False and the properties are left unchanged. The optional autoNo
    ''' is passed through to the data layer by name, and the third argument is always an empty
    ''' string.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pGntNo As Integer, Optional ByVal autoNo As Long = 0) As Boolean
        Try
            Dim data As New dGuaranteeIssue
            Dim ddata As New dDPGRePaymentSchd
            Dim rst As DataTable
            rsMain = data.GetRecord(pAcno, pGntNo, "", autoNo:=autoNo)
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then

                ' Properties must be filled before the GuaranteeType test below, because that test
                ' reads the type just loaded from the row.
                FillProperties()
                ' Cleared on every successful load, so a schedule from a previously loaded
                ' guarantee never carries over to this one.
                DPGRepaySchd = ""
                If GuaranteeType = eGuaranteeType.DeferredPaymentGuarantee Then
                    ' Schedule rows are fetched with the same account number and guarantee number
                    ' as the main record. GetStrings joins them into one string using "^" and "|"
                    ' as separators.
                    rst = ddata.GetRecords(pAcno, pGntNo)
                    If Not rst Is Nothing AndAlso rst.Rows.Count > 0 Then
                        ' When no schedule rows exist, DPGRepaySchd stays empty, as it does for
                        ' any other guarantee type.
                        DPGRepaySchd = GetStrings(rst, "^", "|")
                    End If
                    rst = Nothing
                    ddata = Nothing
                End If
                ' True is set even when the deferred payment schedule is empty, since the schedule
                ' is optional.
                GetRecord = True
            End If
            data = Nothing
            ddata = Nothing
            rst = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Succeeds only when the guarantee number maps to exactly one account. Zero matches, or the
    ''' same number on two accounts, returns False without loading anything, so the caller cannot
    ''' tell those two cases apart.
    ''' </summary>
    Public Function GetRecordByGuaranteeNo(ByVal pGntNo As Integer) As Boolean
        Dim data As dGuaranteeIssue
        Try
            data = New dGuaranteeIssue
            Dim rst As DataTable
            Dim lAcNo As Long
            rst = data.GetAcNoByGuaranteeNo(pGntNo)
            If Not rst Is Nothing AndAlso rst.Rows.Count = 1 Then
                ' With Option Strict Off, the AcNo column is converted to Long implicitly, then
                ' widened to Double when passed to GetRecord.
                lAcNo = rst.Rows(0)("AcNo")
                ' The result comes from GetRecord, so this can still be False if the lookup found
                ' an account but the main record fetch returns no rows.
                GetRecordByGuaranteeNo = GetRecord(lAcNo, pGntNo)
            Else
                'Records not found.....
                GetRecordByGuaranteeNo = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByGuaranteeNo", g_modName)
        Finally
            ' Runs on both success and failure, dropping the data-layer reference after the
            ' lookup.
            data = Nothing
        End Try
    End Function
End Class
