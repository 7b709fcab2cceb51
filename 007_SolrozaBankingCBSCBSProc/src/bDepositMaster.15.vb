' Builds a field-by-field change log for one deposit-master record. RecordChanges reads each
' tracked column from the first row of rsMain into a typed local, using 0, False or an empty
' string where the column is DBNull. It then compares each local with the class member of the same
' name. For each pair that differs, it calls AddChanges on a bChangeHistory object, passing the
' row value as the old value and the member as the new one. Every entry also gets one correction
' batch ID and one working date, both fetched before the first comparison. rsMain must be loaded
' and the members set to their edited values before this runs, and any failure is rethrown through
' LANVOVEXError.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.DAL
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class bDepositMaster : Inherits BusinessCommon : Implements IDisposable

#Region "Record Changes"
    ''' <summary>
    ''' Checks the columns in a fixed order and adds at most one history entry per column, so
    ''' entries in a batch always appear in that order. The method returns nothing: its only effects
    ''' are the AddChanges calls and any exception it throws. If no column differs, no entry is
    ''' added, but the working date and a correction batch ID are still fetched.
    ''' </summary>
    Private Sub RecordChanges()
        ' Used only in the Catch block, where it is passed to LANVOVEXError with g_modName to name
        ' this procedure.
        Const strProc As String = "RecordChanges"
        ' Starts False by default and is set to True by every branch that logs a change, so it
        ' stays False when no column differs.
        Dim blnRecorded As Boolean
        Dim cHistory As bChangeHistory
        ' Typed Object so it can hold whatever FetchWorkingDate returns. It is passed unchanged as
        ' the date argument of every AddChanges call.
        Dim dteCurrDate As Object
        ' One batch ID is shared by all entries from a single call, which lets every change logged
        ' here be grouped together.
        Dim intCrtnID As Integer
        Dim cRNs As bRunningNumbers
        ' Defaults to 0 and becomes 1 only when mNodeId converts to True; the value is passed to
        ' every AddChanges call.
        Dim intNodeFlag As Int16

        ' Date-valued locals such as this one are typed Object. Each can then hold either the
        ' row's value or an empty string when the column is DBNull, and they are later compared as
        ' text.
        Dim bDate As Object

        ' Many local names do not describe their column: ds holds TotalRenewal, cp holds
        ' PeriodDays, dp holds CummulativeTax and cheqcl holds PaidInstallment. The assignment
        ' block below is the only reliable map from local to column, so check it before editing
        ' any comparison.
        Dim bm As Int32
        ' Account numbers are held as Double here and for the SB link, RD-to-FD link,
        ' interest-credit, maturity-credit, TDS-source and old account columns. Comparisons on
        ' them are numeric, not textual.
        Dim dblAcno As Double
        Dim dn As Int16
        Dim BRCode As Int32
        Dim ds As Short
        Dim dp As Decimal
        Dim cp As Int16
        Dim itc As Int16
        Dim ProdCode As Int16
        Dim cntry As Int16
        ' Holds OriginalReceiptNo as a string; DBNull becomes an empty string.
        Dim rn As String
        Dim Amnt As Decimal
        Dim dt As Object
        Dim mds As Short
        Dim feAmt As Decimal
        Dim feRt As Decimal
        Dim fecurr As Int16
        Dim actamnt As Decimal
        ' Term in months; the term in days is in cp. The two are tracked and logged separately.
        Dim intPeriodMonth As Short
        Dim ptt As Short
        Dim ptd As Decimal
        Dim ptdue As Decimal
        Dim ptpaid As Decimal
        Dim pttax As Decimal
        Dim ptdt As Object
        ' Holds the column spelled PartWithrawalMaturity. The member compared later uses the same
        ' spelling.
        Dim ptmaturity As Decimal
        Dim ii As Short
        Dim ipp As Short
        Dim ipt As Decimal
        Dim iref As Short
        Dim ifq As Short
        Dim itd As Object
        Dim ding As Object
        Dim idate As Object
        Dim ifrm As Short
        Dim ibc As Decimal
        Dim lct As Decimal
        Dim imd As Object
        Dim mddt As Short
        Dim penp As Short
        ' Holds PenalAmount. The similarly named ipp and ipp1 hold InterestPattern and
        ' InterestRate.
        Dim ip As Decimal
        Dim ia As Decimal
        Dim ipp1 As Decimal
        Dim ilb As Object
        Dim ims As Object
        Dim ipd As Decimal
        Dim ipdd As Object
        Dim clsdt As Object
        Dim rcream As Object
        Dim intAmnt As Decimal
        Dim accInt As Decimal
        Dim tdsf As Short
        Dim mdsamt As Decimal
        Dim tdsMat As Decimal
        Dim cmi As Byte
        Dim rto As Short
        Dim cra As Decimal
        Dim fisAmt As Decimal
        Dim excInt As Decimal
        Dim matProv As Decimal
        Dim prod As Decimal
        Dim dtOrigDepo As Object
        Dim fl As Short
        Dim cheqcl As Short
        Dim cheqif As Short
        Dim lienRef As Short
        Dim rclt As Short
        Dim rctd As Object
        Dim lpd As Object
        Dim pmf As Short
        Dim agt As Int32
        Dim ccaf As Short
        Dim ccap As Short
        Dim ccmd As Short
        Dim sts As Short
        Dim prnCnt As Short
        Dim intFreq As Short
        Dim oldRt As Decimal
        ' Starts as an empty string and is always overwritten from ReceiptNumber before use.
        Dim tvc As String = ""
        Dim rintbo As Byte
        Dim cCTA As Double
        Dim matCrAc As Double
        Dim TDSAcNo As Double
        Dim rdBr As Int32
        Dim rdAc As Double
        Dim dblSBAc As Double
        Dim InstFrom As Int16
        Dim RenwDays As Int16
        Dim RenwMonths As Int16
        Dim RenwmWd As Int16
        Dim TDSRate As Decimal
        Dim entInt As Decimal
        ' Byte-typed: a stored ReceiptInCustody outside 0 to 255 cannot be converted and ends the
        ' method through the Catch block.
        Dim CustCustody As Byte
        Dim dtCustodtDate As Object
        Dim strCustodyRemark As String
        Dim custodyOp As Int16
        Dim custodySup As Int16
        Dim revDate As Object
        Dim CustodyRevokeOp As Int16
        Dim CustodyRevokeSup As Int16
        Dim cchf As Byte
        Dim revNode As Int32
        Dim custNode As Int32
        Dim oldAc As Double
        Dim oldDepNo As Int16
        Dim ExtConvRen As Byte
        Dim TDSRecvd As Decimal
        ' Boolean locals get False when their column is DBNull, so a missing value compares equal
        ' to a member holding False.
        Dim isECS As Boolean
        Dim ECSRef As Int32
        Dim isFDtoOD As Boolean
        ' Declared Decimal, so the False default used for a DBNull TDSRecoverable converts to 0.
        Dim TDSRec As Decimal

        ' Everything up to the last comparison runs in one Try. An exception at any column skips
        ' all later comparisons, and entries already passed to AddChanges are not withdrawn by
        ' this method.
        Try
            ' mNodeId is used as a condition, so it is converted to Boolean. When it converts to
            ' True the flag becomes 1; otherwise it stays 0. mNodeId itself is also passed
            ' unchanged to every entry.
            If mNodeId Then
                intNodeFlag = 1
            End If

            ' A new history object is created on each call and released in Finally, whether or not
            ' the comparisons succeed.
            cHistory = New bChangeHistory
            ' Fetched once using the member BranchCode, not the branch stored in the row, so every
            ' entry from this call carries the same date.
            dteCurrDate = FetchWorkingDate(BranchCode)
            ' Obtained before any comparison; the same ID goes into every AddChanges call below.
            intCrtnID = GetCorrectionBatchID()

            ' Only row 0 is read, so rsMain must hold at least one row, and any further rows are
            ' ignored. All old values are read before any comparison, so reordering the If blocks
            ' below does not change which old values are logged.
            With rsMain
                ' Every read follows one pattern. IIf evaluates both branches, then its Object
                ' result is converted implicitly to the local's type. A stored value that does not
                ' fit, such as a BranchCode beyond the Int32 range, raises an exception that ends
                ' the method through the Catch block.
                bm = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                ' A DBNull Acno reads as 0, so a member Acno of 0 matches a missing column and
                ' logs nothing.
                dblAcno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                ' DepositNumber goes into an Int16, so a stored value above 32767 cannot be read
                ' and the whole method fails.
                dn = IIf(IsDBNull(.Rows(0).Item("DepositNumber")), 0, .Rows(0).Item("DepositNumber"))
                ' ProdCode receives the Scheme column and is later compared with the Scheme
                ' member.
                ProdCode = IIf(IsDBNull(.Rows(0).Item("Scheme")), 0, .Rows(0).Item("Scheme"))
                ' A DBNull ReceiptNumber becomes an empty string, the same text a blank receipt
                ' gives, so the comparison cannot tell the two apart.
                tvc = IIf(IsDBNull(.Rows(0).Item("ReceiptNumber")), "", .Rows(0).Item("ReceiptNumber"))
                ' Read into a Decimal, so the stored precision is kept for the exact comparison
                ' below.
                Amnt = IIf(IsDBNull(.Rows(0).Item("DepositAmount")), 0, .Rows(0).Item("DepositAmount"))
                ' A DBNull DepositDate becomes an empty string rather than a date, which keeps dt
                ' comparable as text with the DepositDate member.
                dt = IIf(IsDBNull(.Rows(0).Item("DepositDate")), "", .Rows(0).Item("DepositDate"))
                mds = IIf(IsDBNull(.Rows(0).Item("DepositSource")), 0, .Rows(0).Item("DepositSource"))
                intPeriodMonth = IIf(IsDBNull(.Rows(0).Item("PeriodMonth")), 0, .Rows(0).Item("PeriodMonth"))
                ' cp holds PeriodDays, alongside intPeriodMonth for PeriodMonth.
                cp = IIf(IsDBNull(.Rows(0).Item("PeriodDays")), 0, .Rows(0).Item("PeriodDays"))

                ' fl holds Dicgcfees as a Short. Implicit conversion of a non-integer stored value
                ' rounds to even, so 2.5 becomes 2 and 3.5 becomes 4.
                fl = IIf(IsDBNull(.Rows(0).Item("Dicgcfees")), 0, .Rows(0).Item("Dicgcfees"))
                itc = IIf(IsDBNull(.Rows(0).Item("ITCode")), 0, .Rows(0).Item("ITCode"))
                cntry = IIf(IsDBNull(.Rows(0).Item("Country")), 0, .Rows(0).Item("Country"))
                ' The three FE values (amount, rate and currency) are read into separate locals
                ' and logged independently.
                feAmt = IIf(IsDBNull(.Rows(0).Item("FEAmount")), 0, .Rows(0).Item("FEAmount"))
                feRt = IIf(IsDBNull(.Rows(0).Item("FERate")), 0, .Rows(0).Item("FERate"))
                fecurr = IIf(IsDBNull(.Rows(0).Item("FECurrency")), 0, .Rows(0).Item("FECurrency"))
                ' PartWithdrawalTotal is held as a Short, while the part-withdrawal amount, due,
                ' paid and tax columns after it are Decimal.
                ptt = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalTotal")), 0, .Rows(0).Item("PartWithdrawalTotal"))
                ptd = IIf(IsDBNull(.Rows(0).Item("PartWithdrawal")), 0, .Rows(0).Item("PartWithdrawal"))
                ptdue = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalDue")), 0, .Rows(0).Item("PartWithdrawalDue"))
                ptpaid = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalPaid")), 0, .Rows(0).Item("PartWithdrawalPaid"))
                pttax = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalTax")), 0, .Rows(0).Item("PartWithdrawalTax"))
                ' The part-withdrawal date uses the empty-string default on DBNull, like the other
                ' date columns.
                ptdt = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalDate")), "", .Rows(0).Item("PartWithdrawalDate"))
                ' The column name here and the member compared below both use this exact spelling.
                ' A rename must change both, together with the label text passed to AddChanges.
                ptmaturity = IIf(IsDBNull(.Rows(0).Item("PartWithrawalMaturity")), 0, .Rows(0).Item("PartWithrawalMaturity"))
                ii = IIf(IsDBNull(.Rows(0).Item("InterestIndicator")), 0, .Rows(0).Item("InterestIndicator"))
                ipp = IIf(IsDBNull(.Rows(0).Item("InterestPattern")), 0, .Rows(0).Item("InterestPattern"))
                ' ipp1, not ipp, holds InterestRate; ipp holds InterestPattern.
                ipp1 = IIf(IsDBNull(.Rows(0).Item("InterestRate")), 0, .Rows(0).Item("InterestRate"))
                ' ifrm holds InterestFrequency. A separate IntFrequency column is read into
                ' intFreq further down, and the two are tracked independently.
                ifrm = IIf(IsDBNull(.Rows(0).Item("InterestFrequency")), 0, .Rows(0).Item("InterestFrequency"))
                ipt = IIf(IsDBNull(.Rows(0).Item("InterestAmount")), 0, .Rows(0).Item("InterestAmount"))
                ' ibc holds InterestProvision and lct holds InterestPaid; both are Decimal.
                ibc = IIf(IsDBNull(.Rows(0).Item("InterestProvision")), 0, .Rows(0).Item("InterestProvision"))
                lct = IIf(IsDBNull(.Rows(0).Item("InterestPaid")), 0, .Rows(0).Item("InterestPaid"))
                ' ProvisionDate, ProvisionDueDate and InterestPaidDate, plus MaturityDate below,
                ' all become empty strings on DBNull.
                idate = IIf(IsDBNull(.Rows(0).Item("ProvisionDate")), "", .Rows(0).Item("ProvisionDate"))
                ipdd = IIf(IsDBNull(.Rows(0).Item("ProvisionDueDate")), "", .Rows(0).Item("ProvisionDueDate"))
                itd = IIf(IsDBNull(.Rows(0).Item("InterestPaidDate")), "", .Rows(0).Item("InterestPaidDate"))
                iref = IIf(IsDBNull(.Rows(0).Item("InterestReference")), 0, .Rows(0).Item("InterestReference"))
                ' ipd holds MaturityAmount and ding holds MaturityDate.
                ipd = IIf(IsDBNull(.Rows(0).Item("MaturityAmount")), 0, .Rows(0).Item("MaturityAmount"))
                ding = IIf(IsDBNull(.Rows(0).Item("MaturityDate")), "", .Rows(0).Item("MaturityDate"))
                ifq = IIf(IsDBNull(.Rows(0).Item("InstallmentFrequency")), 0, .Rows(0).Item("InstallmentFrequency"))
                ' intAmnt holds InstallmentAmount, not an interest amount.
                intAmnt = IIf(IsDBNull(.Rows(0).Item("InstallmentAmount")), 0, .Rows(0).Item("InstallmentAmount"))
                ' The column is spelled DueInstallament, and the member it is compared with uses
                ' the same spelling.
                mddt = IIf(IsDBNull(.Rows(0).Item("DueInstallament")), 0, .Rows(0).Item("DueInstallament"))
                ' cheqcl holds PaidInstallment despite its name.
                cheqcl = IIf(IsDBNull(.Rows(0).Item("PaidInstallment")), 0, .Rows(0).Item("PaidInstallment"))
                ' ilb holds InstallmentPaidDate and ims holds InstallmentDueDate, both with the
                ' empty-string default.
                ilb = IIf(IsDBNull(.Rows(0).Item("InstallmentPaidDate")), "", .Rows(0).Item("InstallmentPaidDate"))
                ims = IIf(IsDBNull(.Rows(0).Item("InstallmentDueDate")), "", .Rows(0).Item("InstallmentDueDate"))
                penp = IIf(IsDBNull(.Rows(0).Item("PenalPattern")), 0, .Rows(0).Item("PenalPattern"))
                ip = IIf(IsDBNull(.Rows(0).Item("PenalAmount")), 0, .Rows(0).Item("PenalAmount"))
                ' imd holds OverDueDate and is compared later with the member written in lower
                ' case.
                imd = IIf(IsDBNull(.Rows(0).Item("OverDueDate")), "", .Rows(0).Item("OverDueDate"))
                ia = IIf(IsDBNull(.Rows(0).Item("ClosingAmount")), 0, .Rows(0).Item("ClosingAmount"))
                clsdt = IIf(IsDBNull(.Rows(0).Item("ClosingDate")), "", .Rows(0).Item("ClosingDate"))
                ' tdsf holds ClosingSource, and mdsamt on the next line holds FERateClosing.
                tdsf = IIf(IsDBNull(.Rows(0).Item("ClosingSource")), 0, .Rows(0).Item("ClosingSource"))
                mdsamt = IIf(IsDBNull(.Rows(0).Item("FERateClosing")), 0, .Rows(0).Item("FERateClosing"))
                pmf = IIf(IsDBNull(.Rows(0).Item("PaymentMode")), 0, .Rows(0).Item("PaymentMode"))
                ' agt is Int32 and holds Agent.
                agt = IIf(IsDBNull(.Rows(0).Item("Agent")), 0, .Rows(0).Item("Agent"))
                ' rto holds the TDS column, dp holds CummulativeTax and cra holds YearlyTax.
                rto = IIf(IsDBNull(.Rows(0).Item("TDS")), 0, .Rows(0).Item("TDS"))
                dp = IIf(IsDBNull(.Rows(0).Item("CummulativeTax")), 0, .Rows(0).Item("CummulativeTax"))
                cra = IIf(IsDBNull(.Rows(0).Item("YearlyTax")), 0, .Rows(0).Item("YearlyTax"))
                fisAmt = IIf(IsDBNull(.Rows(0).Item("FiscalAmount")), 0, .Rows(0).Item("FiscalAmount"))
                excInt = IIf(IsDBNull(.Rows(0).Item("ExcessInterest")), 0, .Rows(0).Item("ExcessInterest"))
                matProv = IIf(IsDBNull(.Rows(0).Item("MaturityProvision")), 0, .Rows(0).Item("MaturityProvision"))
                ' Product is read into a Decimal, unlike Scheme, which is held as an Int16.
                prod = IIf(IsDBNull(.Rows(0).Item("Product")), 0, .Rows(0).Item("Product"))
                accInt = IIf(IsDBNull(.Rows(0).Item("AccumulateInterest")), 0, .Rows(0).Item("AccumulateInterest"))
                tdsMat = IIf(IsDBNull(.Rows(0).Item("TdsMaturity")), 0, .Rows(0).Item("TdsMaturity"))
                ' rcream holds MaturityProvDate and dtOrigDepo holds OriginalDepoDate, both with
                ' the empty-string default.
                rcream = IIf(IsDBNull(.Rows(0).Item("MaturityProvDate")), "", .Rows(0).Item("MaturityProvDate"))
                dtOrigDepo = IIf(IsDBNull(.Rows(0).Item("OriginalDepoDate")), "", .Rows(0).Item("OriginalDepoDate"))
                rn = IIf(IsDBNull(.Rows(0).Item("OriginalReceiptNo")), "", .Rows(0).Item("OriginalReceiptNo"))
                ' bDate holds DateOfDeposit, which is a different column from DepositDate in dt.
                bDate = IIf(IsDBNull(.Rows(0).Item("DateOfDeposit")), "", .Rows(0).Item("DateOfDeposit"))
                rctd = IIf(IsDBNull(.Rows(0).Item("RenewalDate")), "", .Rows(0).Item("RenewalDate"))
                ' rclt holds NoOfRenewal and ds holds TotalRenewal.
                rclt = IIf(IsDBNull(.Rows(0).Item("NoOfRenewal")), 0, .Rows(0).Item("NoOfRenewal"))
                ds = IIf(IsDBNull(.Rows(0).Item("TotalRenewal")), 0, .Rows(0).Item("TotalRenewal"))
                ' BRCode holds SBLinkBranchCode, not the record's own branch code, which is in bm.
                BRCode = IIf(IsDBNull(.Rows(0).Item("SBLinkBranchCode")), 0, .Rows(0).Item("SBLinkBranchCode"))
                dblSBAc = IIf(IsDBNull(.Rows(0).Item("SBLinkAccount")), 0, .Rows(0).Item("SBLinkAccount"))
                ' actamnt holds FirstDeposit.
                actamnt = IIf(IsDBNull(.Rows(0).Item("FirstDeposit")), 0, .Rows(0).Item("FirstDeposit"))
                ' The RD-to-FD link is read as a branch in rdBr and an account in rdAc.
                rdBr = IIf(IsDBNull(.Rows(0).Item("RDtoFDLinkBranchCode")), 0, .Rows(0).Item("RDtoFDLinkBranchCode"))
                rdAc = IIf(IsDBNull(.Rows(0).Item("RDtoFDLinkAccount")), 0, .Rows(0).Item("RDtoFDLinkAccount"))


                ' oldRt holds ByOldRate as a Decimal, but it is compared as text further down.
                oldRt = IIf(IsDBNull(.Rows(0).Item("ByOldRate")), 0, .Rows(0).Item("ByOldRate"))
                intFreq = IIf(IsDBNull(.Rows(0).Item("IntFrequency")), 0, .Rows(0).Item("IntFrequency"))
                ' ccaf holds FDRprinted and ccap holds FDRinCostody.
                ccaf = IIf(IsDBNull(.Rows(0).Item("FDRprinted")), 0, .Rows(0).Item("FDRprinted"))
                ccap = IIf(IsDBNull(.Rows(0).Item("FDRinCostody")), 0, .Rows(0).Item("FDRinCostody"))
                ' cheqif holds Lien and lienRef holds LienReference.
                cheqif = IIf(IsDBNull(.Rows(0).Item("Lien")), 0, .Rows(0).Item("Lien"))
                lienRef = IIf(IsDBNull(.Rows(0).Item("LienReference")), 0, .Rows(0).Item("LienReference"))
                ' ccmd holds InterestPayment and sts holds Status.
                ccmd = IIf(IsDBNull(.Rows(0).Item("InterestPayment")), 0, .Rows(0).Item("InterestPayment"))
                sts = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                ' prnCnt holds ReceiptPrintCnt and lpd holds LastPrintDate.
                prnCnt = IIf(IsDBNull(.Rows(0).Item("ReceiptPrintCnt")), 0, .Rows(0).Item("ReceiptPrintCnt"))
                lpd = IIf(IsDBNull(.Rows(0).Item("LastPrintDate")), "", .Rows(0).Item("LastPrintDate"))
                ' rintbo is a Byte, so a stored IsFwdChqIssued outside 0 to 255 cannot be read.
                rintbo = IIf(IsDBNull(.Rows(0).Item("IsFwdChqIssued")), 0, .Rows(0).Item("IsFwdChqIssued"))
                ' The interest-credit account, maturity-credit account and TDS source account are
                ' held as Double.
                cCTA = IIf(IsDBNull(.Rows(0).Item("InterestCreditToAccount")), 0, .Rows(0).Item("InterestCreditToAccount"))
                matCrAc = IIf(IsDBNull(.Rows(0).Item("MaturityCrAcNo")), 0, .Rows(0).Item("MaturityCrAcNo"))
                TDSAcNo = IIf(IsDBNull(.Rows(0).Item("TDSFromAcNo")), 0, .Rows(0).Item("TDSFromAcNo"))

                ' The four renewal settings are read here: instruction, period in days, period in
                ' months and whether to renew with interest.
                InstFrom = IIf(IsDBNull(.Rows(0).Item("RenewInstruction")), 0, .Rows(0).Item("RenewInstruction"))
                RenwDays = IIf(IsDBNull(.Rows(0).Item("RenewalPeriodDays")), 0, .Rows(0).Item("RenewalPeriodDays"))
                RenwMonths = IIf(IsDBNull(.Rows(0).Item("RenewalPeriodMonth")), 0, .Rows(0).Item("RenewalPeriodMonth"))
                RenwmWd = IIf(IsDBNull(.Rows(0).Item("RenewWithInterest")), 0, .Rows(0).Item("RenewWithInterest"))
                ' TDSRate holds EnticipatedTDS and entInt holds EnticipatedInterest.
                TDSRate = IIf(IsDBNull(.Rows(0).Item("EnticipatedTDS")), 0, .Rows(0).Item("EnticipatedTDS"))
                entInt = IIf(IsDBNull(.Rows(0).Item("EnticipatedInterest")), 0, .Rows(0).Item("EnticipatedInterest"))
                CustCustody = IIf(IsDBNull(.Rows(0).Item("ReceiptInCustody")), 0, .Rows(0).Item("ReceiptInCustody"))

                ' Unlike the other columns, CustodyDate is tested with IsDate rather than
                ' IsDBNull. DBNull and any stored value that is not a date both become an empty
                ' string, so only real dates reach the comparison.
                dtCustodtDate = IIf(Not IsDate(.Rows(0).Item("CustodyDate")), "", .Rows(0).Item("CustodyDate"))
                ' CustodyRemarks defaults to an empty string and is later checked with a plain
                ' string comparison.
                strCustodyRemark = IIf(IsDBNull(.Rows(0).Item("CustodyRemarks")), "", .Rows(0).Item("CustodyRemarks"))
                custodyOp = IIf(IsDBNull(.Rows(0).Item("CustodyOperator")), 0, .Rows(0).Item("CustodyOperator"))
                custodySup = IIf(IsDBNull(.Rows(0).Item("CustodySupervisor")), 0, .Rows(0).Item("CustodySupervisor"))
                ' cmi holds IsCustodyAuthorised as a Byte.
                cmi = IIf(IsDBNull(.Rows(0).Item("IsCustodyAuthorised")), 0, .Rows(0).Item("IsCustodyAuthorised"))
                ' CustodyRevokeDate uses the same IsDate test as CustodyDate.
                revDate = IIf(Not IsDate(.Rows(0).Item("CustodyRevokeDate")), "", .Rows(0).Item("CustodyRevokeDate"))
                CustodyRevokeOp = IIf(IsDBNull(.Rows(0).Item("CustodyRevokeOperator")), 0, .Rows(0).Item("CustodyRevokeOperator"))
                CustodyRevokeSup = IIf(IsDBNull(.Rows(0).Item("CustodyRevokeSupervisor")), 0, .Rows(0).Item("CustodyRevokeSupervisor"))
                cchf = IIf(IsDBNull(.Rows(0).Item("IsCustodyRevokeAuthorised")), 0, .Rows(0).Item("IsCustodyRevokeAuthorised"))

                ' revNode and custNode hold the RevokeNode and CustodyNode columns as Int32.
                revNode = IIf(IsDBNull(.Rows(0).Item("RevokeNode")), 0, .Rows(0).Item("RevokeNode"))
                custNode = IIf(IsDBNull(.Rows(0).Item("CustodyNode")), 0, .Rows(0).Item("CustodyNode"))

                ' oldAc and oldDepNo hold OldAcNo and OldDepositNumber.
                oldAc = IIf(IsDBNull(.Rows(0).Item("OldAcNo")), 0, .Rows(0).Item("OldAcNo"))
                oldDepNo = IIf(IsDBNull(.Rows(0).Item("OldDepositNumber")), 0, .Rows(0).Item("OldDepositNumber"))

                ExtConvRen = IIf(IsDBNull(.Rows(0).Item("ExtConvRenInd")), 0, .Rows(0).Item("ExtConvRenInd"))
                ' TDSRecvd holds TDSReceived as a Decimal.
                TDSRecvd = IIf(IsDBNull(.Rows(0).Item("TDSReceived")), 0, .Rows(0).Item("TDSReceived"))

                ' IntThroughECS defaults to False on DBNull. The Object result converts implicitly
                ' to Boolean, so a stored numeric 0 becomes False and any other number becomes
                ' True.
                isECS = IIf(IsDBNull(.Rows(0).Item("IntThroughECS")), False, .Rows(0).Item("IntThroughECS"))
                ECSRef = IIf(IsDBNull(.Rows(0).Item("ECSRefAuto")), 0, .Rows(0).Item("ECSRefAuto"))

                ' FDODActivated follows the same Boolean pattern as IntThroughECS.
                isFDtoOD = IIf(IsDBNull(.Rows(0).Item("FDODActivated")), False, .Rows(0).Item("FDODActivated"))
                ' The False default converts to 0 in this Decimal local, so a DBNull
                ' TDSRecoverable compares equal to a member value of 0.
                TDSRec = IIf(IsDBNull(.Rows(0).Item("TDSRecoverable")), False, .Rows(0).Item("TDSRecoverable"))

            End With

            ' Every comparison block below has the same shape. If the row value differs from the
            ' member, blnRecorded is set and the old and new values are passed to AddChanges with
            ' labels; otherwise nothing happens. For example, a row BranchCode of 101 and a member
            ' of 205 give one entry: old value 101, labelled "Old BranchCode: 101", and new value
            ' 205.
            If bm <> BranchCode Then
                blnRecorded = True

                ' The entry is keyed by the member BranchCode, Acno and DepositNumber, that is,
                ' the new values. After a branch move the history is filed under the new branch,
                ' and the old branch appears only in the old-value arguments.
                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "BranchCode", bm, "Old BranchCode: " & bm, BranchCode, "New BranchCode: " & BranchCode, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Compared as Double. If the account number changes from 1001 to 1002, the entry
            ' records old 1001 and new 1002.
            If dblAcno <> Acno Then
                blnRecorded = True

                ' Acno and DepositNumber each appear twice in the argument list, always as member
                ' values, so a changed account number is filed under the new number.
                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "Acno", dblAcno, "Old Acno : " & dblAcno, Acno, "New Acno : " & Acno, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' dn is an Int16 and DepositNumber is compared numerically, so a DBNull column (read
            ' as 0) matches a member of 0.
            If dn <> DepositNumber Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "DepositNumber", dn, "Old DepositNumber : " & dn, DepositNumber, "New DepositNumber : " & DepositNumber, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' The row side comes from the Scheme column, so the label and column name both say
            ' Scheme even though the local is ProdCode.
            If ProdCode <> Scheme Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "Scheme", ProdCode, "Old Scheme : " & ProdCode, Scheme, "New Scheme: " & Scheme, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Visual Basic string comparison treats Nothing and an empty string as equal, so a
            ' DBNull column and an unset ReceiptNumber member produce no entry.
            If tvc <> ReceiptNumber Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ReceiptNumber", tvc, "Old ReceiptNumber : " & tvc, ReceiptNumber, "New ReceiptNumber: " & ReceiptNumber, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Decimal comparison is numeric, so 5000.00 in the row and 5000 in the member are
            ' equal and log nothing, while 5000 against 5000.01 logs one entry.
            If Amnt <> DepositAmount Then
                blnRecorded = True

                ' These labels carry no Old or New prefix: the two descriptions read
                ' "DepositAmount:5000" and "DepositAmount :5500" for those values.
                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "DepositAmount", Amnt, "DepositAmount:" & Amnt, DepositAmount, "DepositAmount :" & DepositAmount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Dates are compared by appending an empty string to both sides, which turns each into
            ' text. A DBNull column (already an empty string) and a member holding Nothing both
            ' become empty, so no entry is logged for them. Two dates count as equal only when
            ' their text forms match.
            If (dt & "") <> (DepositDate & "") Then
                blnRecorded = True

                ' The raw dt and DepositDate values are passed, not their text forms, so the old
                ' value can be an empty string while the new one is a date.
                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "DepositDate", dt, "Old DepositDate: " & dt, DepositDate, " New DepositDate: " & DepositDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' mds holds DepositSource as a Short.
            If mds <> DepositSource Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "DepositSource", mds, "Old DepositSource: " & mds, DepositSource, "New DepositSource: " & DepositSource, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Months and days are logged as separate entries. Changing a term from 12 months and 0
            ' days to 0 months and 365 days logs two entries in one batch.
            If intPeriodMonth <> PeriodMonth Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PeriodMonth", intPeriodMonth, "Old PeriodMonth: " & intPeriodMonth, PeriodMonth, "New PeriodMonth: " & PeriodMonth, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If cp <> PeriodDays Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PeriodDays", cp, "Old PeriodDays: " & cp, PeriodDays, "New PeriodDays: " & PeriodDays, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' fl is compared with Dicgcfees after the rounding conversion done when it was read.
            If fl <> Dicgcfees Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "Dicgcfees", fl, "Old Dicgcfees: " & fl, Dicgcfees, "New Dicgcfees: " & Dicgcfees, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If itc <> ITCode Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ITCode", itc, "Old ITCode: " & itc, ITCode, "New ITCode: " & ITCode, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If cntry <> Country Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "Country", cntry, "Old Country: " & cntry, Country, "New Country: " & Country, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' A change to only the FE rate, for example 82.10 to 82.45, logs one entry; the amount
            ' and currency blocks stay silent.
            If feAmt <> FEAmount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FEAmount", feAmt, "Old FEAmount: " & feAmt, FEAmount, "New FEAmount: " & FEAmount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If feRt <> FERate Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FERate", feRt, "Old FERate: " & feRt, FERate, "New FERate: " & FERate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If fecurr <> FECurrency Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FECurrency", fecurr, "Old FECurrency: " & fecurr, FECurrency, "New FECurrency: " & FECurrency, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Each part-withdrawal column is logged on its own, so one part withdrawal that
            ' updates the total, amount, paid and tax columns adds four entries to the same batch.
            If ptt <> PartWithdrawalTotal Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PartWithdrawalTotal", ptt, "Old PartWithdrawalTotal: " & ptt, PartWithdrawalTotal, "New PartWithdrawalTotal: " & PartWithdrawalTotal, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If ptd <> PartWithdrawal Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PartWithdrawal", ptd, "Old PartWithdrawal: " & ptd, PartWithdrawal, "New PartWithdrawal: " & PartWithdrawal, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If ptdue <> PartWithdrawalDue Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PartWithdrawalDue", ptdue, "Old PartWithdrawalDue: " & ptdue, PartWithdrawalDue, "New PartWithdrawalDue: " & PartWithdrawalDue, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If ptpaid <> PartWithdrawalPaid Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PartWithdrawalPaid", ptpaid, "Old PartWithdrawalPaid: " & ptpaid, PartWithdrawalPaid, "New PartWithdrawalPaid: " & PartWithdrawalPaid, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If pttax <> PartWithdrawalTax Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PartWithdrawalTax", pttax, "Old PartWithdrawalTax: " & pttax, PartWithdrawalTax, "New PartWithdrawalTax: " & PartWithdrawalTax, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' The same text comparison as the other date columns; a cleared part-withdrawal date
            ' is logged with a new value of Nothing or an empty string.
            If (ptdt & "") <> (PartWithdrawalDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PartWithdrawalDate", ptdt, "Old PartWithdrawalDate: " & ptdt, PartWithdrawalDate, "New PartWithdrawalDate: " & PartWithdrawalDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Compared numerically against the member with the same unusual spelling.
            If ptmaturity <> PartWithrawalMaturity Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PartWithrawalMaturity", ptmaturity, "Old PartWithrawalMaturity: " & ptmaturity, PartWithrawalMaturity, "New PartWithrawalMaturity: " & PartWithrawalMaturity, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ii holds InterestIndicator; a change from 0 to 1 logs one entry.
            If ii <> InterestIndicator Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestIndicator", ii, "Old InterestIndicator: " & ii, InterestIndicator, "New InterestIndicator: " & InterestIndicator, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If ipp <> InterestPattern Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestPattern", ipp, "Old InterestPattern: " & ipp, InterestPattern, "New InterestPattern: " & InterestPattern, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ipp1 is the rate. A change from 7.25 to 7.5 logs old 7.25 and new 7.5, and ipp (the
            ' pattern) is checked separately above.
            If ipp1 <> InterestRate Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestRate", ipp1, "Old InterestRate: " & ipp1, InterestRate, "New InterestRate: " & InterestRate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' InterestFrequency is compared here; IntFrequency has its own block further down.
            If ifrm <> InterestFrequency Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestFrequency", ifrm, "Old InterestFrequency: " & ifrm, InterestFrequency, "New InterestFrequency: " & InterestFrequency, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Interest amount, provision and paid are three separate Decimal comparisons, each
            ' giving at most one entry.
            If ipt <> InterestAmount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestAmount", ipt, "Old InterestAmount: " & ipt, InterestAmount, "New InterestAmount: " & InterestAmount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If ibc <> InterestProvision Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestProvision", ibc, "Old InterestProvision: " & ibc, InterestProvision, "New InterestProvision: " & InterestProvision, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If lct <> InterestPaid Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestPaid", lct, "Old InterestPaid: " & lct, InterestPaid, "New InterestPaid: " & InterestPaid, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ProvisionDate and ProvisionDueDate are compared as text. A row without a date and a
            ' member holding one logs an old value of an empty string.
            If (idate & "") <> (ProvisionDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ProvisionDate", idate, "Old ProvisionDate: " & idate, ProvisionDate, "New ProvisionDate: " & ProvisionDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If (ipdd & "") <> (ProvisionDueDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ProvisionDueDate", ipdd, "Old ProvisionDueDate: " & ipdd, ProvisionDueDate, "New ProvisionDueDate: " & ProvisionDueDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' InterestPaidDate follows the same text comparison as the other dates.
            If (itd & "") <> (InterestPaidDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestPaidDate", itd, "Old InterestPaidDate: " & itd, InterestPaidDate, "New InterestPaidDate: " & InterestPaidDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' iref holds InterestReference.
            If iref <> InterestReference Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestReference", iref, "Old InterestReference: " & iref, InterestReference, "New InterestReference: " & InterestReference, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ipd is the maturity amount; its maturity date follows in ding.
            If ipd <> MaturityAmount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "MaturityAmount", ipd, "Old MaturityAmount: " & ipd, MaturityAmount, "New MaturityAmount: " & MaturityAmount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If (ding & "") <> (MaturityDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "MaturityDate", ding, "Old MaturityDate: " & ding, MaturityDate, "New MaturityDate: " & MaturityDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ifq holds InstallmentFrequency and intAmnt holds InstallmentAmount; each is logged
            ' separately.
            If ifq <> InstallmentFrequency Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InstallmentFrequency", ifq, "Old InstallmentFrequency: " & ifq, InstallmentFrequency, "New InstallmentFrequency: " & InstallmentFrequency, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If intAmnt <> InstallmentAmount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InstallmentAmount", intAmnt, "Old InstallmentAmount: " & intAmnt, InstallmentAmount, "New InstallmentAmount: " & InstallmentAmount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' mddt is compared with the member spelled DueInstallament.
            If mddt <> DueInstallament Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "DueInstallament", mddt, "Old DueInstallament: " & mddt, DueInstallament, "New DueInstallament: " & DueInstallament, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' The paid-installment count is in cheqcl. Moving from 5 to 6 logs old 5 and new 6.
            If cheqcl <> PaidInstallment Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PaidInstallment", cheqcl, "Old PaidInstallment: " & cheqcl, PaidInstallment, "New PaidInstallment: " & PaidInstallment, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' The installment paid and due dates are compared as text, so two DBNull-or-Nothing
            ' values never produce an entry.
            If (ilb & "") <> (InstallmentPaidDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InstallmentPaidDate", ilb, "Old InstallmentPaidDate: " & ilb, InstallmentPaidDate, "New InstallmentPaidDate: " & InstallmentPaidDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If (ims & "") <> (InstallmentDueDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InstallmentDueDate", ims, "Old InstallmentDueDate: " & ims, InstallmentDueDate, "New InstallmentDueDate: " & InstallmentDueDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' penp holds PenalPattern and ip, in the next block, holds PenalAmount.
            If penp <> PenalPattern Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PenalPattern", penp, "Old PenalPattern: " & penp, PenalPattern, "New PenalPattern: " & PenalPattern, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If ip <> PenalAmount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PenalAmount", ip, "Old PenalAmount: " & ip, PenalAmount, "New PenalAmount: " & PenalAmount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' The member is written in lower case here. Visual Basic names are case-insensitive,
            ' so this is the same OverDueDate member, while the label text keeps the lower-case
            ' spelling.
            If (imd & "") <> (overduedate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "OverDueDate", imd, "Old overduedate: " & imd, overduedate, "New overduedate: " & overduedate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ia holds ClosingAmount.
            If ia <> ClosingAmount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ClosingAmount", ia, "Old ClosingAmount: " & ia, ClosingAmount, "New ClosingAmount: " & ClosingAmount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ClosingDate is the only date whose old and new values are also passed to AddChanges
            ' in text form. Both arguments are strings, and an absent date is passed as an empty
            ' string rather than as DBNull or Nothing.
            If (clsdt & "") <> (ClosingDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ClosingDate", (clsdt & ""), "Old ClosingDate: " & (clsdt & ""), (ClosingDate & ""), "New ClosingDate: " & (ClosingDate & ""), Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' tdsf holds ClosingSource.
            If tdsf <> ClosingSource Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ClosingSource", tdsf, "Old ClosingSource: " & tdsf, ClosingSource, "New ClosingSource: " & ClosingSource, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' mdsamt holds FERateClosing.
            If mdsamt <> FERateClosing Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FERateClosing", mdsamt, "Old FERateClosing: " & mdsamt, FERateClosing, "New FERateClosing: " & FERateClosing, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' pmf holds PaymentMode.
            If pmf <> PaymentMode Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "PaymentMode", pmf, "Old PaymentMode: " & pmf, PaymentMode, "New PaymentMode: " & PaymentMode, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' agt and Agent are compared as integers.
            If agt <> Agent Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "Agent", agt, "Old Agent: " & agt, Agent, "New Agent: " & Agent, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' rto holds the TDS column.
            If rto <> TDS Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "TDS", rto, "Old TDS: " & rto, TDS, "New TDS: " & TDS, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' dp holds CummulativeTax and cra, in the next block, holds YearlyTax.
            If dp <> CummulativeTax Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CummulativeTax", dp, "Old CummulativeTax: " & dp, CummulativeTax, "New CummulativeTax: " & CummulativeTax, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If cra <> YearlyTax Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "YearlyTax", cra, "Old YearlyTax: " & cra, YearlyTax, "New YearlyTax: " & YearlyTax, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' fisAmt holds FiscalAmount, excInt holds ExcessInterest and matProv holds
            ' MaturityProvision, each with its own entry.
            If fisAmt <> FiscalAmount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FiscalAmount", fisAmt, "Old FiscalAmount: " & fisAmt, FiscalAmount, "New FiscalAmount: " & FiscalAmount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If excInt <> ExcessInterest Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ExcessInterest", excInt, "Old ExcessInterest: " & excInt, ExcessInterest, "New ExcessInterest: " & ExcessInterest, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If matProv <> MaturityProvision Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "MaturityProvision", matProv, "Old MaturityProvision: " & matProv, MaturityProvision, "New MaturityProvision: " & MaturityProvision, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' prod is a Decimal, so the comparison with Product is numeric.
            If prod <> Product Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "Product", prod, "Old Product: " & prod, Product, "New Product: " & Product, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' accInt holds AccumulateInterest and tdsMat holds TdsMaturity.
            If accInt <> AccumulateInterest Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "AccumulateInterest", accInt, "Old AccumulateInterest: " & accInt, AccumulateInterest, "New AccumulateInterest: " & AccumulateInterest, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If tdsMat <> TdsMaturity Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "TdsMaturity", tdsMat, "Old TdsMaturity: " & tdsMat, TdsMaturity, "New TdsMaturity: " & TdsMaturity, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' rcream holds MaturityProvDate and is compared as text.
            If (rcream & "") <> (MaturityProvDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "MaturityProvDate", rcream, "Old MaturityProvDate: " & rcream, MaturityProvDate, "New MaturityProvDate: " & MaturityProvDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If (dtOrigDepo & "") <> (OriginalDepoDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "OriginalDepoDate", dtOrigDepo, "Old OriginalDepoDate: " & dtOrigDepo, OriginalDepoDate, "New OriginalDepoDate: " & OriginalDepoDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' This is a string comparison, so Nothing and an empty OriginalReceiptNo are treated
            ' as equal.
            If rn <> OriginalReceiptNo Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "OriginalReceiptNo", rn, "Old OriginalReceiptNo: " & rn, OriginalReceiptNo, "New OriginalReceiptNo: " & OriginalReceiptNo, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' bDate holds DateOfDeposit, a different column from the DepositDate compared earlier.
            If (bDate & "") <> (DateOfDeposit & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "DateOfDeposit", bDate, "Old DateOfDeposit: " & bDate, DateOfDeposit, "New DateOfDeposit: " & DateOfDeposit, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' rctd holds RenewalDate.
            If (rctd & "") <> (RenewalDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "RenewalDate", rctd, "Old RenewalDate: " & rctd, RenewalDate, "New RenewalDate: " & RenewalDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' rclt is NoOfRenewal and ds is TotalRenewal. A renewal that raises them from 2 to 3
            ' and from 5 to 6 logs two entries.
            If rclt <> NoOfRenewal Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "NoOfRenewal", rclt, "Old NoOfRenewal: " & rclt, NoOfRenewal, "New NoOfRenewal: " & NoOfRenewal, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If ds <> TotalRenewal Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "TotalRenewal", ds, "Old TotalRenewal: " & ds, TotalRenewal, "New TotalRenewal: " & TotalRenewal, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' This checks the SB link branch, separate from the record's own branch compared at
            ' the top.
            If BRCode <> SBLinkBranchCode Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "SBLinkBranchCode", BRCode, "Old SBLinkBranchCode: " & BRCode, SBLinkBranchCode, "New SBLinkBranchCode: " & SBLinkBranchCode, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' The SB link account is compared as a Double.
            If dblSBAc <> SBLinkAccount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "SBLinkAccount", dblSBAc, "Old SBLinkAccount: " & dblSBAc, SBLinkAccount, "New SBLinkAccount: " & SBLinkAccount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If actamnt <> FirstDeposit Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FirstDeposit", actamnt, "Old FirstDeposit: " & actamnt, FirstDeposit, "New FirstDeposit: " & FirstDeposit, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' rdBr and rdAc are the RD-to-FD link branch and account, compared separately.
            If rdBr <> RDtoFDLinkBranchCode Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "RDtoFDLinkBranchCode", rdBr, "Old RDtoFDLinkBranchCode: " & rdBr, RDtoFDLinkBranchCode, "New RDtoFDLinkBranchCode: " & RDtoFDLinkBranchCode, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If rdAc <> RDtoFDLinkAccount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "RDtoFDLinkAccount", rdAc, "Old RDtoFDLinkAccount: " & rdAc, RDtoFDLinkAccount, "New RDtoFDLinkAccount: " & RDtoFDLinkAccount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Unlike the other numeric columns, ByOldRate is compared as text. The & operator
            ' binds tighter than <>, so each side is first turned into a string, and an entry is
            ' logged whenever the two strings differ.
            If oldRt & "" <> ByOldRate & "" Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ByOldRate", oldRt, "Old ByOldRate: " & oldRt, ByOldRate, "New ByOldRate: " & ByOldRate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' intFreq holds IntFrequency, a separate column from InterestFrequency in ifrm.
            If intFreq <> IntFrequency Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "IntFrequency", intFreq, "Old IntFrequency: " & intFreq, IntFrequency, "New IntFrequency: " & IntFrequency, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ccaf holds FDRprinted and ccap, in the next block, holds FDRinCostody.
            If ccaf <> FDRprinted Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FDRprinted", ccaf, "Old FDRprinted: " & ccaf, FDRprinted, "New FDRprinted: " & FDRprinted, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If ccap <> FDRinCostody Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FDRinCostody", ccap, "Old FDRinCostody: " & ccap, FDRinCostody, "New FDRinCostody: " & FDRinCostody, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' cheqif holds Lien and lienRef holds LienReference; both are Short.
            If cheqif <> Lien Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "Lien", cheqif, "Old Lien: " & cheqif, Lien, "New Lien: " & Lien, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If lienRef <> LienReference Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "LienReference", lienRef, "Old LienReference: " & lienRef, LienReference, "New LienReference: " & LienReference, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ccmd holds InterestPayment.
            If ccmd <> InterestPayment Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestPayment", ccmd, "Old InterestPayment: " & ccmd, InterestPayment, "New InterestPayment: " & InterestPayment, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' sts holds Status. A status change from 1 to 2 logs one entry.
            If sts <> Status Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "Status", sts, "Old Status: " & sts, Status, "New Status: " & Status, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' A reprint that raises ReceiptPrintCnt from 1 to 2 and sets a new LastPrintDate logs
            ' two entries.
            If prnCnt <> ReceiptPrintCnt Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ReceiptPrintCnt", prnCnt, "Old ReceiptPrintCnt: " & prnCnt, ReceiptPrintCnt, "New ReceiptPrintCnt: " & ReceiptPrintCnt, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If (lpd & "") <> (LastPrintDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "LastPrintDate", lpd, "Old LastPrintDate: " & lpd, LastPrintDate, "New LastPrintDate: " & LastPrintDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' rintbo is a Byte and holds IsFwdChqIssued.
            If rintbo <> IsFwdChqIssued Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "IsFwdChqIssued", rintbo, "Old IsFwdChqIssued: " & rintbo, IsFwdChqIssued, "New IsFwdChqIssued: " & IsFwdChqIssued, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' cCTA, matCrAc and TDSAcNo are Double account numbers compared numerically.
            If cCTA <> InterestCreditToAccount Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "InterestCreditToAccount", cCTA, "Old InterestCreditToAccount: " & cCTA, InterestCreditToAccount, "New InterestCreditToAccount: " & InterestCreditToAccount, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If matCrAc <> MaturityCrAcNo Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "MaturityCrAcNo", matCrAc, "Old MaturityCrAcNo: " & matCrAc, MaturityCrAcNo, "New MaturityCrAcNo: " & MaturityCrAcNo, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If TDSAcNo <> TDSFromAcNo Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "TDSFromAcNo", TDSAcNo, "Old TDSFromAcNo: " & TDSAcNo, TDSFromAcNo, "New TDSFromAcNo: " & TDSFromAcNo, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' InstFrom holds RenewInstruction; the renewal period days, months and with-interest
            ' setting follow as separate blocks.
            If InstFrom <> RenewInstruction Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "RenewInstruction", InstFrom, "Old RenewInstruction: " & InstFrom, RenewInstruction, "New RenewInstruction: " & RenewInstruction, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If RenwDays <> RenewalPeriodDays Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "RenewalPeriodDays", RenwDays, "Old RenewalPeriodDays: " & RenwDays, RenewalPeriodDays, "New RenewalPeriodDays: " & RenewalPeriodDays, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If RenwMonths <> RenewalPeriodMonth Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "RenewalPeriodMonth", RenwMonths, "Old RenewalPeriodMonth: " & RenwMonths, RenewalPeriodMonth, "New RenewalPeriodMonth: " & RenewalPeriodMonth, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If RenwmWd <> RenewWithInterest Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "RenewWithInterest", RenwmWd, "Old RenewWithInterest: " & RenwmWd, RenewWithInterest, "New RenewWithInterest: " & RenewWithInterest, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' TDSRate holds EnticipatedTDS, and entInt, in the next block, holds
            ' EnticipatedInterest.
            If TDSRate <> EnticipatedTDS Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "EnticipatedTDS", TDSRate, "Old EnticipatedTDS: " & TDSRate, EnticipatedTDS, "New EnticipatedTDS: " & EnticipatedTDS, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If entInt <> EnticipatedInterest Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "EnticipatedInterest", entInt, "Old EnticipatedInterest: " & entInt, EnticipatedInterest, "New EnticipatedInterest: " & EnticipatedInterest, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' CustCustody holds ReceiptInCustody as a Byte.
            If CustCustody <> ReceiptInCustody Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ReceiptInCustody", CustCustody, "Old ReceiptInCustody: " & CustCustody, ReceiptInCustody, "New ReceiptInCustody: " & ReceiptInCustody, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Because of the IsDate read, a stored CustodyDate that is not a date counts as empty
            ' here, and a member CustodyDate of Nothing then matches it.
            If (dtCustodtDate & "") <> (CustodyDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CustodyDate", dtCustodtDate, "Old CustodyDate: " & dtCustodtDate, CustodyDate, "New CustodyDate: " & CustodyDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' Both sides are strings, and Nothing equals an empty string, so clearing the remark
            ' to Nothing from an empty column logs nothing.
            If strCustodyRemark <> CustodyRemarks Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CustodyRemarks", strCustodyRemark, "Old CustodyRemarks: " & strCustodyRemark, CustodyRemarks, "New CustodyRemarks: " & CustodyRemarks, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' custodyOp and custodySup hold CustodyOperator and CustodySupervisor.
            If custodyOp <> CustodyOperator Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CustodyOperator", custodyOp, "Old CustodyOperator: " & custodyOp, CustodyOperator, "New CustodyOperator: " & CustodyOperator, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If custodySup <> CustodySupervisor Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CustodySupervisor", custodySup, "Old CustodySupervisor: " & custodySup, CustodySupervisor, "New CustodySupervisor: " & CustodySupervisor, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' cmi holds IsCustodyAuthorised as a Byte.
            If cmi <> IsCustodyAuthorised Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "IsCustodyAuthorised", cmi, "Old IsCustodyAuthorised: " & cmi, IsCustodyAuthorised, "New IsCustodyAuthorised: " & IsCustodyAuthorised, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' revDate uses the same IsDate-based empty default as CustodyDate.
            If (revDate & "") <> (CustodyRevokeDate & "") Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CustodyRevokeDate", revDate, "Old CustodyRevokeDate: " & revDate, CustodyRevokeDate, "New CustodyRevokeDate: " & CustodyRevokeDate, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' CustodyRevokeOp and CustodyRevokeSup hold the revoke operator and supervisor.
            If CustodyRevokeOp <> CustodyRevokeOperator Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CustodyRevokeOperator", CustodyRevokeOp, "Old CustodyRevokeOperator: " & CustodyRevokeOp, CustodyRevokeOperator, "New CustodyRevokeOperator: " & CustodyRevokeOperator, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If CustodyRevokeSup <> CustodyRevokeSupervisor Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CustodyRevokeSupervisor", CustodyRevokeSup, "Old CustodyRevokeSupervisor: " & CustodyRevokeSup, CustodyRevokeSupervisor, "New CustodyRevokeSupervisor: " & CustodyRevokeSupervisor, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' cchf holds IsCustodyRevokeAuthorised.
            If cchf <> IsCustodyRevokeAuthorised Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "IsCustodyRevokeAuthorised", cchf, "Old IsCustodyRevokeAuthorised: " & cchf, IsCustodyRevokeAuthorised, "New IsCustodyRevokeAuthorised: " & IsCustodyRevokeAuthorised, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' revNode holds RevokeNode and custNode, in the next block, holds CustodyNode.
            If revNode <> RevokeNode Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "RevokeNode", revNode, "Old RevokeNode: " & revNode, RevokeNode, "New RevokeNode: " & RevokeNode, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If custNode <> CustodyNode Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "CustodyNode", custNode, "Old CustodyNode: " & custNode, CustodyNode, "New CustodyNode: " & CustodyNode, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' oldAc holds OldAcNo as a Double and oldDepNo holds OldDepositNumber.
            If oldAc <> OldAcNo Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "OldAcNo", oldAc, "Old OldAcNo: " & oldAc, OldAcNo, "New OldAcNo: " & OldAcNo, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            If oldDepNo <> OldDepositNumber Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "OldDepositNumber", oldDepNo, "Old OldDepositNumber: " & oldDepNo, OldDepositNumber, "New OldDepositNumber: " & OldDepositNumber, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ExtConvRen holds ExtConvRenInd as a Byte.
            If ExtConvRen <> ExtConvRenInd Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ExtConvRenInd", ExtConvRen, "Old ExtConvRenInd: " & ExtConvRen, ExtConvRenInd, "New ExtConvRenInd: " & ExtConvRenInd, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' TDSRecvd holds TDSReceived and is compared as a Decimal.
            If TDSRecvd <> TDSReceived Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "TDSReceived", TDSRecvd, "Old TDSReceived: " & TDSRecvd, TDSReceived, "New TDSReceived: " & TDSReceived, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' This is a Boolean comparison. The labels render the values as True or False, for
            ' example "Old IntThroughECS: False".
            If isECS <> IntThroughECS Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "IntThroughECS", isECS, "Old IntThroughECS: " & isECS, IntThroughECS, "New IntThroughECS: " & IntThroughECS, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' ECSRef holds ECSRefAuto as an Int32.
            If ECSRef <> ECSRefAuto Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "ECSRefAuto", ECSRef, "Old ECSRefAuto: " & ECSRef, ECSRefAuto, "New ECSRefAuto: " & ECSRefAuto, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' isFDtoOD holds FDODActivated; a DBNull column reads False.
            If isFDtoOD <> FDODActivated Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "FDODActivated", isFDtoOD, "Old FDODActivated: " & isFDtoOD, FDODActivated, "New FDODActivated: " & FDODActivated, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            ' TDSRec is a Decimal, so the comparison with TDSRecoverable is numeric, and a DBNull
            ' column reads as 0.
            If TDSRec <> TDSRecoverable Then
                blnRecorded = True

                cHistory.AddChanges(BranchCode, intCrtnID, "depositmaster", "TDSRecoverable", TDSRec, "Old TDSRecoverable: " & TDSRec, TDSRecoverable, "New TDSRecoverable: " & TDSRecoverable, Acno, DepositNumber, dteCurrDate, CorrOperator, 0, intNodeFlag, mNodeId, DBNull.Value, Acno, DepositNumber, EnumClass.AccountOpeningProcessEnum.DepositMaster, Nothing)
            End If

            cRNs = Nothing

        Catch ex As Exception
            ' Any failure above arrives here: an empty rsMain, a column name the row lacks, a
            ' value too large for its local, or an error from AddChanges. The exception is passed
            ' with strProc and g_modName to LANVOVEXError, and whatever that returns is thrown.
            Throw LANVOVEXError(ex, strProc, g_modName)
        Finally
            ' Runs on both success and failure, dropping the reference to the history object
            ' created at the start.
            cHistory = Nothing
        End Try
    End Sub

#End Region

End Class
