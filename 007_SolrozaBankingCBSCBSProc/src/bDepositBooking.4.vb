' Copies a deposit booking's property values into the first row of the rsMain table. FillRs writes
' one column per property. Most numeric, text and date values pass through a test that stores a
' database NULL in place of 0, an empty string or Nothing. Amounts such as DepositAmount,
' InterestRate, the tax figures and the credit-split fields are written unchanged. rsMain must
' already hold at least one row, and any failure is rethrown through basGen.LANVOVEXError tagged
' with the routine name.
Imports Solroza.Banking.CBS.Enums
Imports System.Web

Partial Public Class bDepositBooking
    Inherits BusinessCommon

#Region "Private Routines"
    ''' <summary>
    ''' Writes each listed column of rsMain.Rows(0) from the matching property and returns nothing.
    ''' Only row 0 is touched, so any further rows keep their values. An empty table makes the first
    ''' Rows(0) access throw IndexOutOfRangeException, which the Catch below rethrows. Each column
    ''' name string must exist in rsMain, or the DataRow indexer throws ArgumentException on that
    ''' line.
    ''' </summary>
    Private Sub FillRs()
        Try
            'Fill the data to be saved to the recordset 
            'rsMain
            'SAVE RECORD

            With rsMain
                ' IIf always evaluates both branches and returns Object. For example, AutoNo = 0
                ' stores DBNull.Value while AutoNo = 42 stores 42. The same zero-to-NULL rule runs
                ' through most lines below, so a real value of 0 cannot be kept in those columns.
                .Rows(0)("AutoNo") = IIf(AutoNo = 0, DBNull.Value, AutoNo)
                .Rows(0)("ClgTrnBranch") = IIf(ClgTrnBranch = 0, DBNull.Value, ClgTrnBranch)
                .Rows(0)("ClgTrnAuto") = IIf(ClgTrnAuto = 0, DBNull.Value, ClgTrnAuto)
                ' ClgTrnDate is not given an IIf test; how an unset date is written depends on
                ' GetDateForDB.
                .Rows(0)("ClgTrnDate") = GetDateForDB(ClgTrnDate)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                ' Status is stored as-is, including 0. It is assigned again further down from the
                ' same property, so the column holds the current Status either way.
                .Rows(0)("Status") = Status
                .Rows(0)("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0)("Scheme") = IIf(Scheme = 0, DBNull.Value, Scheme)
                ' In Visual Basic, comparing a Nothing string with "" using = gives True, so both
                ' Nothing and an empty ReceiptNumber become NULL. A value made only of spaces is
                ' kept.
                .Rows(0)("ReceiptNumber") = IIf(ReceiptNumber = "", DBNull.Value, ReceiptNumber)
                ' DepositAmount skips the zero test, so a zero amount is stored as 0, not NULL.
                .Rows(0)("DepositAmount") = DepositAmount
                ' Dates use IsNothing instead of a zero test; a date property holding Nothing
                ' becomes NULL.
                .Rows(0)("DepositDate") = IIf(IsNothing(DepositDate), DBNull.Value, DepositDate)
                .Rows(0)("DepositSource") = IIf(DepositSource = 0, DBNull.Value, DepositSource)
                .Rows(0)("PeriodMonth") = IIf(PeriodMonth = 0, DBNull.Value, PeriodMonth)
                .Rows(0)("PeriodDays") = IIf(PeriodDays = 0, DBNull.Value, PeriodDays)
                .Rows(0)("Dicgcfees") = IIf(Dicgcfees = 0, DBNull.Value, Dicgcfees)
                .Rows(0)("ITCode") = IIf(ITCode = 0, DBNull.Value, ITCode)
                .Rows(0)("Country") = IIf(Country = 0, DBNull.Value, Country)
                .Rows(0)("FEAmount") = IIf(FEAmount = 0, DBNull.Value, FEAmount)
                .Rows(0)("FERate") = IIf(FERate = 0, DBNull.Value, FERate)
                .Rows(0)("FECurrency") = IIf(FECurrency = 0, DBNull.Value, FECurrency)
                .Rows(0)("PartWithdrawalTotal") = IIf(PartWithdrawalTotal = 0, DBNull.Value, PartWithdrawalTotal)
                .Rows(0)("PartWithdrawal") = IIf(PartWithdrawal = 0, DBNull.Value, PartWithdrawal)
                .Rows(0)("PartWithdrawalDue") = IIf(PartWithdrawalDue = 0, DBNull.Value, PartWithdrawalDue)
                .Rows(0)("PartWithdrawalPaid") = IIf(PartWithdrawalPaid = 0, DBNull.Value, PartWithdrawalPaid)
                .Rows(0)("PartWithdrawalTax") = IIf(PartWithdrawalTax = 0, DBNull.Value, PartWithdrawalTax)
                .Rows(0)("PartWithdrawalDate") = IIf(IsNothing(PartWithdrawalDate), DBNull.Value, PartWithdrawalDate)
                ' The column string is spelled PartWithrawalMaturity, like the property, and it
                ' has to match the column name in rsMain exactly as written.
                .Rows(0)("PartWithrawalMaturity") = IIf(PartWithrawalMaturity = 0, DBNull.Value, PartWithrawalMaturity)
                .Rows(0)("InterestIndicator") = IIf(InterestIndicator = 0, DBNull.Value, InterestIndicator)
                .Rows(0)("InterestPattern") = IIf(InterestPattern = 0, DBNull.Value, InterestPattern)
                ' InterestRate and the interest amount, provision and paid values on the following
                ' lines are written raw, so 0 stays 0.
                .Rows(0)("InterestRate") = InterestRate
                .Rows(0)("InterestFrequency") = IIf(InterestFrequency = 0, DBNull.Value, InterestFrequency)
                .Rows(0)("InterestAmount") = InterestAmount
                .Rows(0)("InterestProvision") = InterestProvision
                .Rows(0)("InterestPaid") = InterestPaid
                .Rows(0)("ProvisionDate") = IIf(IsNothing(ProvisionDate), DBNull.Value, ProvisionDate)
                .Rows(0)("ProvisionDueDate") = IIf(IsNothing(ProvisionDueDate), DBNull.Value, ProvisionDueDate)
                ' InterestPaidDate is written only when IsDate accepts it. Anything IsDate
                ' rejects, such as a string that is not a date, stores NULL.
                If IsDate(InterestPaidDate) Then
                    .Rows(0)("InterestPaidDate") = IIf(IsNothing(InterestPaidDate), DBNull.Value, InterestPaidDate)
                Else
                    .Rows(0)("InterestPaidDate") = DBNull.Value
                End If

                ' InterestReference is copied unchanged with no NULL substitution.
                .Rows(0)("InterestReference") = InterestReference
                .Rows(0)("MaturityAmount") = IIf(MaturityAmount = 0, DBNull.Value, MaturityAmount)
                .Rows(0)("MaturityDate") = IIf(IsNothing(MaturityDate), DBNull.Value, MaturityDate)
                .Rows(0)("InstallmentFrequency") = IIf(InstallmentFrequency = 0, DBNull.Value, InstallmentFrequency)
                .Rows(0)("InstallmentAmount") = IIf(InstallmentAmount = 0, DBNull.Value, InstallmentAmount)
                .Rows(0)("DueInstallament") = IIf(DueInstallament = 0, DBNull.Value, DueInstallament)
                .Rows(0)("PaidInstallment") = IIf(PaidInstallment = 0, DBNull.Value, PaidInstallment)
                .Rows(0)("InstallmentPaidDate") = IIf(IsNothing(InstallmentPaidDate), DBNull.Value, InstallmentPaidDate)
                .Rows(0)("InstallmentDueDate") = IIf(IsNothing(InstallmentDueDate), DBNull.Value, InstallmentDueDate)
                .Rows(0)("PenalPattern") = IIf(PenalPattern = 0, DBNull.Value, PenalPattern)
                .Rows(0)("PenalAmount") = IIf(PenalAmount = 0, DBNull.Value, PenalAmount)
                ' Visual Basic names are case-insensitive, so overduedate here is whatever member
                ' carries that name in any casing.
                .Rows(0)("OverDueDate") = IIf(IsNothing(overduedate), DBNull.Value, overduedate)
                .Rows(0)("ClosingAmount") = IIf(ClosingAmount = 0, DBNull.Value, ClosingAmount)
                .Rows(0)("ClosingDate") = IIf(IsNothing(ClosingDate), DBNull.Value, ClosingDate)
                .Rows(0)("ClosingSource") = IIf(ClosingSource = 0, DBNull.Value, ClosingSource)
                .Rows(0)("FERateClosing") = IIf(FERateClosing = 0, DBNull.Value, FERateClosing)
                .Rows(0)("PaymentMode") = IIf(PaymentMode = 0, DBNull.Value, PaymentMode)
                .Rows(0)("Agent") = IIf(Agent = 0, DBNull.Value, Agent)
                .Rows(0)("TDS") = IIf(TDS = 0, DBNull.Value, TDS)
                ' The tax, fiscal and excess-interest values are stored raw, keeping zeros as 0.
                .Rows(0)("CummulativeTax") = CummulativeTax
                .Rows(0)("YearlyTax") = YearlyTax
                .Rows(0)("FiscalAmount") = FiscalAmount
                .Rows(0)("ExcessInterest") = ExcessInterest
                .Rows(0)("MaturityProvision") = IIf(MaturityProvision = 0, DBNull.Value, MaturityProvision)
                .Rows(0)("Product") = IIf(Product = 0, DBNull.Value, Product)
                .Rows(0)("AccumulateInterest") = AccumulateInterest
                .Rows(0)("TdsMaturity") = IIf(TdsMaturity = 0, DBNull.Value, TdsMaturity)
                .Rows(0)("MaturityProvDate") = IIf(IsNothing(MaturityProvDate), DBNull.Value, MaturityProvDate)
                .Rows(0)("OriginalDepoDate") = IIf(IsNothing(OriginalDepoDate), DBNull.Value, OriginalDepoDate)
                .Rows(0)("OriginalReceiptNo") = IIf(OriginalReceiptNo = "", DBNull.Value, OriginalReceiptNo)
                .Rows(0)("DateOfDeposit") = IIf(IsNothing(DateOfDeposit), DBNull.Value, DateOfDeposit)
                .Rows(0)("RenewalDate") = IIf(IsNothing(RenewalDate), DBNull.Value, RenewalDate)
                ' A deposit with NoOfRenewal = 0 stores NULL here, not 0.
                .Rows(0)("NoOfRenewal") = IIf(NoOfRenewal = 0, DBNull.Value, NoOfRenewal)
                .Rows(0)("TotalRenewal") = IIf(TotalRenewal = 0, DBNull.Value, TotalRenewal)
                .Rows(0)("SBLinkBranchCode") = IIf(SBLinkBranchCode = 0, DBNull.Value, SBLinkBranchCode)
                .Rows(0)("SBLinkAccount") = IIf(SBLinkAccount = 0, DBNull.Value, SBLinkAccount)
                .Rows(0)("FirstDeposit") = IIf(FirstDeposit = 0, DBNull.Value, FirstDeposit)
                .Rows(0)("RDtoFDLinkBranchCode") = IIf(RDtoFDLinkBranchCode = 0, DBNull.Value, RDtoFDLinkBranchCode)
                .Rows(0)("RDtoFDLinkAccount") = IIf(RDtoFDLinkAccount = 0, DBNull.Value, RDtoFDLinkAccount)
                .Rows(0)("ByOldRate") = IIf(ByOldRate = 0, DBNull.Value, ByOldRate)
                .Rows(0)("IntFrequency") = IIf(IntFrequency = 0, DBNull.Value, IntFrequency)
                .Rows(0)("FDRprinted") = IIf(FDRprinted = 0, DBNull.Value, FDRprinted)
                .Rows(0)("FDRinCostody") = IIf(FDRinCostody = 0, DBNull.Value, FDRinCostody)
                .Rows(0)("Lien") = IIf(Lien = 0, DBNull.Value, Lien)
                .Rows(0)("LienReference") = IIf(LienReference = 0, DBNull.Value, LienReference)
                .Rows(0)("InterestPayment") = IIf(InterestPayment = 0, DBNull.Value, InterestPayment)
                .Rows(0)("Status") = Status
                .Rows(0)("ReceiptPrintCnt") = IIf(ReceiptPrintCnt = 0, DBNull.Value, ReceiptPrintCnt)
                ' The branch order here is the reverse of the IIf lines above: IsDate true keeps
                ' LastPrintDate, otherwise NULL. CustodyDate and CustodyRevokeDate follow the same
                ' rule.
                .Rows(0)("LastPrintDate") = IIf(IsDate(LastPrintDate), LastPrintDate, DBNull.Value)
                .Rows(0)("IsFwdChqIssued") = IIf(IsFwdChqIssued = 0, DBNull.Value, IsFwdChqIssued)
                .Rows(0)("InterestCreditToAccount") = IIf(InterestCreditToAccount = 0, DBNull.Value, InterestCreditToAccount)
                .Rows(0)("MaturityCrAcNo") = IIf(MaturityCrAcNo = 0, DBNull.Value, MaturityCrAcNo)
                .Rows(0)("TDSFromAcNo") = IIf(TDSFromAcNo = 0, DBNull.Value, TDSFromAcNo)
                ' The renewal instruction and renewal period fields are written unchanged, so a
                ' zero period is stored as 0.
                .Rows(0)("RenewInstruction") = RenewInstruction
                .Rows(0)("RenewalPeriodDays") = RenewalPeriodDays
                .Rows(0)("RenewalPeriodMonth") = RenewalPeriodMonth
                .Rows(0)("RenewWithInterest") = RenewWithInterest
                .Rows(0)("EnticipatedInterest") = IIf(IsDBNull(EnticipatedInterest), DBNull.Value, EnticipatedInterest)
                .Rows(0)("EnticipatedTDS") = IIf(EnticipatedTDS = 0, DBNull.Value, EnticipatedTDS)
                ' The custody fields are tested with IsDBNull rather than for zero. A DBNull
                ' property is replaced by 0, "" or False, so these columns receive a value where
                ' the earlier pattern would store NULL. For example, ReceiptInCustody = DBNull
                ' stores 0, while ReceiptInCustody = 1 stores 1.
                .Rows(0)("ReceiptInCustody") = IIf(IsDBNull(ReceiptInCustody), 0, ReceiptInCustody)
                .Rows(0)("CustodyDate") = IIf(IsDate(CustodyDate), CustodyDate, DBNull.Value)
                .Rows(0)("CustodyRemarks") = IIf(IsDBNull(CustodyRemarks), "", CustodyRemarks)
                .Rows(0)("CustodyOperator") = IIf(IsDBNull(CustodyOperator), 0, CustodyOperator)
                .Rows(0)("CustodySupervisor") = IIf(IsDBNull(CustodySupervisor), 0, CustodySupervisor)
                .Rows(0)("IsCustodyAuthorised") = IIf(IsDBNull(IsCustodyAuthorised), 0, IsCustodyAuthorised)
                .Rows(0)("CustodyRevokeDate") = IIf(IsDate(CustodyRevokeDate), CustodyRevokeDate, DBNull.Value)
                .Rows(0)("CustodyRevokeOperator") = IIf(IsDBNull(CustodyRevokeOperator), 0, CustodyRevokeOperator)
                .Rows(0)("CustodyRevokeSupervisor") = IIf(IsDBNull(CustodyRevokeSupervisor), 0, CustodyRevokeSupervisor)
                .Rows(0)("IsCustodyRevokeAuthorised") = IIf(IsDBNull(IsCustodyRevokeAuthorised), 0, IsCustodyRevokeAuthorised)
                .Rows(0)("RevokeNode") = IIf(IsDBNull(RevokeNode), 0, RevokeNode)
                .Rows(0)("CustodyNode") = IIf(IsDBNull(CustodyNode), 0, CustodyNode)
                .Rows(0)("ExtConvRenInd") = IIf(IsDBNull(ExtConvRenInd), 0, ExtConvRenInd)
                ' IntThroughECS falls back to False rather than 0 when the property is DBNull.
                .Rows(0)("IntThroughECS") = IIf(IsDBNull(IntThroughECS), False, IntThroughECS)
                .Rows(0)("ECSRefAuto") = IIf(IsDBNull(ECSRefAuto), 0, ECSRefAuto)
                .Rows(0)("FDODActivated") = FDODActivated
                .Rows(0)("TDSRecoverable") = TDSRecoverable
                ' Five account and percentage pairs for interest credit, then five for maturity
                ' credit, are copied unchanged, including zeros. Nothing here checks that the
                ' percentages add up to any total.
                .Rows(0)("IntCrAcNo1") = IntCrAcNo1
                .Rows(0)("IntCrPerc1") = IntCrPerc1
                .Rows(0)("IntCrAcNo2") = IntCrAcNo2
                .Rows(0)("IntCrPerc2") = IntCrPerc2
                .Rows(0)("IntCrAcNo3") = IntCrAcNo3
                .Rows(0)("IntCrPerc3") = IntCrPerc3
                .Rows(0)("IntCrAcNo4") = IntCrAcNo4
                .Rows(0)("IntCrPerc4") = IntCrPerc4
                .Rows(0)("IntCrAcNo5") = IntCrAcNo5
                .Rows(0)("IntCrPerc5") = IntCrPerc5
                .Rows(0)("MatCrAcNo1") = MatCrAcNo1
                .Rows(0)("MatCrPerc1") = MatCrPerc1
                .Rows(0)("MatCrAcNo2") = MatCrAcNo2
                .Rows(0)("MatCrPerc2") = MatCrPerc2
                .Rows(0)("MatCrAcNo3") = MatCrAcNo3
                .Rows(0)("MatCrPerc3") = MatCrPerc3
                .Rows(0)("MatCrAcNo4") = MatCrAcNo4
                .Rows(0)("MatCrPerc4") = MatCrPerc4
                .Rows(0)("MatCrAcNo5") = MatCrAcNo5
                .Rows(0)("MatCrPerc5") = MatCrPerc5
                ' PostingStatus, DailyAuto and DepNo are stored raw, while DailyTrnDate passes
                ' through GetDateForDB like ClgTrnDate.
                .Rows(0)("PostingStatus") = PostingStatus
                .Rows(0)("DailyAuto") = DailyAuto
                .Rows(0)("DailyTrnDate") = GetDateForDB(DailyTrnDate)
                .Rows(0)("DepNo") = DepNo

                ' Each of the five nominee slots uses six columns: name, relation code, relation
                ' name, birth date, percentage and customer number. Values are written as they
                ' stand and only the birth date goes through GetDateForDB, so an unused slot
                ' stores whatever its properties hold.
                .Rows(0)("NomNm1") = NomNm1 'Nomination fields
                .Rows(0)("NomRelCd1") = NomRelCd1
                .Rows(0)("NomRelNm1") = NomRelNm1
                .Rows(0)("NomBirthDate1") = GetDateForDB(NomBirthDate1)
                .Rows(0)("NomPerc1") = NomPerc1
                .Rows(0)("NomCustNo1") = NomCustNo1

                .Rows(0)("NomNm2") = NomNm2
                .Rows(0)("NomRelCd2") = NomRelCd2
                .Rows(0)("NomRelNm2") = NomRelNm2
                .Rows(0)("NomBirthDate2") = GetDateForDB(NomBirthDate2)
                .Rows(0)("NomPerc2") = NomPerc2
                .Rows(0)("NomCustNo2") = NomCustNo2

                .Rows(0)("NomNm3") = NomNm3
                .Rows(0)("NomRelCd3") = NomRelCd3
                .Rows(0)("NomRelNm3") = NomRelNm3
                .Rows(0)("NomBirthDate3") = GetDateForDB(NomBirthDate3)
                .Rows(0)("NomPerc3") = NomPerc3
                .Rows(0)("NomCustNo3") = NomCustNo3

                .Rows(0)("NomNm4") = NomNm4
                .Rows(0)("NomRelCd4") = NomRelCd4
                .Rows(0)("NomRelNm4") = NomRelNm4
                .Rows(0)("NomBirthDate4") = GetDateForDB(NomBirthDate4)
                .Rows(0)("NomPerc4") = NomPerc4
                .Rows(0)("NomCustNo4") = NomCustNo4

                .Rows(0)("NomNm5") = NomNm5
                .Rows(0)("NomRelCd5") = NomRelCd5
                .Rows(0)("NomRelNm5") = NomRelNm5
                .Rows(0)("NomBirthDate5") = GetDateForDB(NomBirthDate5)
                .Rows(0)("NomPerc5") = NomPerc5
                .Rows(0)("NomCustNo5") = NomCustNo5

                ' Both remark texts and their types are copied with no NULL substitution.
                .Rows(0)("Remarks1") = Remarks1
                .Rows(0)("RemarksType1") = RemarksType1
                .Rows(0)("Remarks2") = Remarks2
                .Rows(0)("RemarksType2") = RemarksType2
                ' Appending "" turns a Nothing name into an empty string before Trim$. As a
                ' result, Nothing, "" and "   " all store NULL, while " ABC " is stored untrimmed
                ' as " ABC ".
                .Rows(0)("TenderDepositName") = IIf(Trim$(TenderDepositName & "") = "", DBNull.Value, TenderDepositName)
            End With

        Catch ex As Exception
            ' Each assignment takes effect as soon as it runs, so a failure part way through
            ' leaves the earlier columns already changed. The error is passed on through
            ' LANVOVEXError with the routine name.
            Throw basGen.LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
#End Region

End Class
