' Copies deposit data into history and passbook tables, each method with one SQL statement built
' as a string. StoreDepositDetailsBeforeUpdate copies a DepositMaster row into
' DepositTransactions, stamped with a supplied transaction date and batch number. The two passbook
' methods add unprinted rows to trnpassbook: one for a single given entry, or one for each
' qualifying pending row of a transfer batch. Each method runs its statement through the inherited
' ExecuteQuery and returns True when it finishes. Any exception is rethrown as the result of
' LANVOVEXError, given the method name and g_modName, and calls share no state.
Imports Solroza.Banking.CBS.Deposits
Imports Solroza.Banking.CBS.Enums
Partial Public Class dDailytransactions
    Inherits DataCommon
    '///Used For Error Handling

#Region "Insert Records"
    '************************************************************************************
    'Function       :   StoreDepositDetailsBeforeUpdate
    'Description    :   Store Details Of Deposit in BackUp Master.
    'Parameters     :
    'Return Value   :   Success/Failure {True/False}
    'Comments       :
    '************************************************************************************
    Public Function StoreDepositDetailsBeforeUpdate(ByVal iBranchCode As Integer, ByVal iTrnDate As Date, ByVal iTDBatchNumber As Integer, ByVal iAcno As Double, ByRef iDepositNumber As Int16) As Boolean
        ' The column list and the SELECT list must stay in the same order and count, because
        ' INSERT ... SELECT matches them by position, not by name.
        Dim lSQL As String

        Try

            ' Target columns for the copy; adding a column here needs the matching source column
            ' at the same position in the SELECT below.
            lSQL = "INSERT INTO DepositTransactions (BranchCode, TrnDate, TDBatchNumber, Acno, " & _
                    " DepositNumber, Scheme, ReceiptNumber, DepositAmount, DepositDate, DepositSource, " & _
                    " PeriodMonth, PeriodDays, Dicgcfees, ITCode, Country, FEAmount, FERate, FECurrency, " & _
                    " PartWithdrawalTotal, PartWithdrawal, PartWithdrawalDue, PartWithdrawalPaid, " & _
                    " PartWithdrawalTax, PartWithdrawalDate, PartWithrawalMaturity, InterestIndicator, " & _
                    " InterestPattern, InterestRate, InterestFrequency, InterestAmount, InterestProvision, " & _
                    " InterestPaid, ProvisionDate, ProvisionDueDate, InterestPaidDate, InterestReference, " & _
                    " MaturityAmount, MaturityDate, InstallmentFrequency, InstallmentAmount, DueInstallament, " & _
                    " PaidInstallment, InstallmentPaidDate, InstallmentDueDate, PenalPattern, PenalAmount, " & _
                    " OverDueDate, ClosingAmount, ClosingDate, ClosingSource, FERateClosing, PaymentMode, " & _
                    " Agent, TDS, CummulativeTax, YearlyTax, FiscalAmount, ExcessInterest, MaturityProvision, " & _
                    " Product, AccumulateInterest, TdsMaturity, MaturityProvDate, OriginalDepoDate, " & _
                    " OriginalReceiptNo, OldAcNo, OldDepositNumber, DateOfDeposit, RenewalDate, NoOfRenewal, " & _
                    " TotalRenewal, SBLinkBranchCode, SBLinkAccount, FirstDeposit, RDtoFDLinkBranchCode, " & _
                    " RDtoFDLinkAccount, ByOldRate, IntFrequency, FDRprinted, FDRinCostody, Lien, LienReference, " & _
                    " InterestPayment, Status, ReceiptPrintCnt, LastPrintDate, IsFwdChqIssued, MaturityCrAcNo, " & _
                    " TDSFromAcNo, EnticipatedInterest, EnticipatedTDS, RenewInstruction, RenewalPeriodDays, " & _
                    " RenewalPeriodMonth, RenewWithInterest, ReceiptInCustody, CustodyDate, CustodyRemarks, " & _
                    " CustodyOperator, CustodySupervisor, IsCustodyAuthorised, CustodyRevokeDate, " & _
                    " CustodyRevokeOperator, CustodyRevokeSupervisor, IsCustodyRevokeAuthorised, RevokeNode, " & _
                    " CustodyNode, ExtConvRenInd, InterestCreditToAccount, TDSReceived)"
            ' Only TrnDate and TDBatchNumber come from the parameters; every other value,
            ' BranchCode included, is taken from the master row, so iBranchCode does not affect
            ' what is written. The date is formatted with SQLDATEFORMAT(False) and usCulture so
            ' its text does not depend on the machine's regional settings.
            lSQL = lSQL & " SELECT BranchCode, '" & iTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "', " & iTDBatchNumber & _
                 ", Acno, DepositNumber, Scheme, ReceiptNumber, " & _
                 " DepositAmount, DepositDate, DepositSource, PeriodMonth, PeriodDays, Dicgcfees, ITCode, " & _
                 " Country, FEAmount, FERate, FECurrency, PartWithdrawalTotal, PartWithdrawal, " & _
                 " PartWithdrawalDue, PartWithdrawalPaid, PartWithdrawalTax, PartWithdrawalDate, " & _
                 " PartWithrawalMaturity, InterestIndicator, InterestPattern, InterestRate, " & _
                 " InterestFrequency, InterestAmount, InterestProvision, InterestPaid, ProvisionDate, " & _
                 " ProvisionDueDate, InterestPaidDate, InterestReference, MaturityAmount, MaturityDate, " & _
                 " InstallmentFrequency, InstallmentAmount, DueInstallament, PaidInstallment, " & _
                 " InstallmentPaidDate, InstallmentDueDate, PenalPattern, PenalAmount, OverDueDate, " & _
                 " ClosingAmount, ClosingDate, ClosingSource, FERateClosing, PaymentMode, Agent, TDS, " & _
                 " CummulativeTax, YearlyTax, FiscalAmount, ExcessInterest, MaturityProvision, Product, " & _
                 " AccumulateInterest, TdsMaturity, MaturityProvDate, OriginalDepoDate, OriginalReceiptNo, " & _
                 " OldAcNo, OldDepositNumber, DateOfDeposit, RenewalDate, NoOfRenewal, TotalRenewal, " & _
                 " SBLinkBranchCode, SBLinkAccount, FirstDeposit, RDtoFDLinkBranchCode, RDtoFDLinkAccount, " & _
                 " ByOldRate, IntFrequency, FDRprinted, FDRinCostody, Lien, LienReference, InterestPayment, " & _
                 " Status, ReceiptPrintCnt, LastPrintDate, IsFwdChqIssued, MaturityCrAcNo, TDSFromAcNo, " & _
                 " EnticipatedInterest, EnticipatedTDS, RenewInstruction, RenewalPeriodDays, " & _
                 " RenewalPeriodMonth, RenewWithInterest, ReceiptInCustody, CustodyDate, CustodyRemarks, " & _
                 " CustodyOperator, CustodySupervisor, IsCustodyAuthorised, CustodyRevokeDate, " & _
                 " CustodyRevokeOperator, CustodyRevokeSupervisor, IsCustodyRevokeAuthorised, RevokeNode, " & _
                 " CustodyNode , ExtConvRenInd, InterestCreditToAccount, TDSReceived " & _
                 " From DepositMaster " & _
                 " Where AcNo = " & iAcno & " And DepositNumber = " & iDepositNumber & ""

            ' If no master row has AcNo = iAcno and DepositNumber = iDepositNumber, nothing is
            ' inserted and the call still succeeds. Example: iAcno 1001 and iDepositNumber 3 copy
            ' every DepositMaster row with that pair, whatever its branch.
            ExecuteQuery(lSQL, True, 180)
            ' True is the only value returned; a failure surfaces as an exception instead.
            Return True
        Catch Ex As Exception
            ' Wraps the original exception together with the method name, so callers see failures
            ' in one form.
            Throw LANVOVEXError(Ex, "StoreDepositDetailsBeforeUpdate", g_modName, True)
        End Try
    End Function

    '************************************************************************************
    'Function       :   InsertEntryInTrnPassBook
    'Description    :   Insert Entry In trnPassbook if interest credit to account.
    'Parameters     :
    'Return Value   :   Success/Failure {True/False}
    'Comments       :
    '************************************************************************************
    Public Function InsertEntryInTrnPassBook(ByVal iAcno As Double, ByVal iDepositNumber As Int16, _
    ByVal iBranchCode As Integer, ByVal iTrnDate As Date, ByVal iAuto As Integer) As Boolean
        Dim lSQL As String
        Try
            ' Writes exactly one row, with printed set to 0. The caller supplies auto, which is
            ' stored as given, so it must already identify the transaction being queued.
            lSQL = "insert into trnpassbook" & _
             " (auto, trndate, branchcode, acno, depositnumber, printed)" & _
             "   values (" & iAuto & ",'" & iTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'," & _
             "" & iBranchCode & "," & iAcno & "," & iDepositNumber & ", 0)"
            ' The statement runs as built; no check is made that the account allows passbook
            ' printing.
            ExecuteQuery(lSQL, True, 180)
            Return True
        Catch Ex As Exception
            ' Same wrapping as above, tagged with this method's name.
            Throw LANVOVEXError(Ex, "InsertEntryInTrnPassBook", g_modName, True)
        End Try
    End Function
    '************************************************************************************
    'Function       :   InsertTransferBatchRecordsInTrnPassBook
    'Description    :   Insert pending entries of a transfer batch in trnPassbook for
    '                       accounts that allow passbook printing.
    'Parameters     :   Branch Code, Batch ID
    'Return Value   :   Success/Failure {True/False}
    'Comments       :
    '************************************************************************************
    Public Function InsertTransferBatchRecordsInTrnPassBook(ByVal iBranchCode As Integer, _
    ByVal iBatchID As Integer) As Boolean
        Dim lSQL As String
        Try
            ' Copies each matching dailytransactions row into trnpassbook, keeping its auto, date,
            ' branch, account and deposit number and setting printed to 0. A row qualifies only
            ' when all of these hold: its account and account type join on type and currency code;
            ' the branch parameters for that branch, type and currency have PassbookPrintingAllow
            ' equal to 1, with a null flag treated as 0 through the GetIsNullForSQL function; the
            ' type's basetype is between 2 and 6; and the row belongs to batch iBatchID at
            ' iBranchCode, with status 0, authorised 0 and type below 27. Example: batch 45 at
            ' branch 2 queues only its pending, unauthorised rows on passbook-enabled accounts.
            lSQL = "insert into trnpassbook (auto, trndate, branchcode, acno, depositnumber, printed) " & _
                          " select d.auto, d.trndate, d.branchcode, d.acno, d.depositnumber, 0" & _
                          " from dailytransactions d, accounttype t,accounts a,AccountTypeBranchParameters p" & _
                          " where d.acno=a.acno and d.actype=a.actype and t.code=a.actype" & _
                          " and a.currencycode=t.currencycode and d.AcType = t.Code" & _
                          " and p.BranchCode=a.BranchCode" & _
                          " and p.code=a.AcType" & _
                          " and p.CurrencyCode=a.CurrencyCode" & _
                          " and " & GetIsNullForSQL() & "(p.PassbookPrintingAllow,0)=1 and t.basetype between 2 and 6" & _
                          " and d.scrollid = " & iBatchID & " and d.branchcode = " & iBranchCode & _
                          " and d.status = 0 and d.authorised = 0" & _
                          " and d.type < 27"
            ' A batch with no qualifying rows inserts nothing and still succeeds. Running the
            ' method twice for the same batch inserts its rows again, because nothing here
            ' excludes entries already present.
            ExecuteQuery(lSQL, True, 180)
            Return True
        Catch Ex As Exception
            ' Rethrows through LANVOVEXError with this method's name, as the other methods do.
            Throw LANVOVEXError(Ex, "InsertTransferBatchRecordsInTrnPassBook", g_modName, True)
        End Try
    End Function
#End Region

End Class
