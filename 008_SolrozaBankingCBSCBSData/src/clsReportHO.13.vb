' Builds a plain-text, column-aligned printout of one deposit account type's settings for a
' report. GetFDAcType reads the columns of a single DataRow and turns them into lines. It hands
' each line, one at a time, to StringToRs together with the caller's DataTable, so the order of
' calls is the top-to-bottom order of the printout. The lines are grouped into titled sections:
' Main/TDS, Interest, Renewal, Recurring Deposit, FD/RD/Overdue, Part Withdrawal/Statement,
' Transaction/Flexi and Period. Numeric flag columns appear as Y/N, and coded columns appear as
' fixed-width words so that the text after them lines up.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic


Imports Solroza.Banking.CBS.Enums

Imports Oracle.DataAccess.Client
Imports LanvovexCKBarcode128.LANVOVEXBarcode
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data
Partial Public Class ClsReportHO
    Inherits clsCommon


    ''' <summary>
    ''' Writes the full settings block for the account type in RsCur into rs, using the same rs on
    ''' every StringToRs call. iType is not read here. It returns True once the last line has been
    ''' written; every column named below must exist in RsCur's table, or the Item lookup fails and
    ''' the error goes to the Catch.
    ''' </summary>
    Public Function GetFDAcType(ByVal RsCur As DataRow, ByRef rs As DataTable, ByVal iType As Integer) As Boolean
        Try
            Dim i As Integer
            Dim sAlphaCode As String
            Dim sRow As String
            ' Concatenating with "" turns a DBNull column into an empty string, so an account type
            ' without an alpha code still prints, just with an empty code. The same idiom is used
            ' before every Val call below: a null flag becomes Val("") = 0 and prints as "N".
            sAlphaCode = RsCur.Item("AlphaCode") & ""

            ' The 10 - FindLen padding makes " Description" start at the same column for codes of
            ' different lengths, up to ten characters; for a four-character code such as "FD01" it
            ' adds six spaces of padding.
            sRow = "Alpha Code : " & sAlphaCode & GetSpace(10 - FindLen(sAlphaCode)) & " Description : " & RsCur.Item("AccountName") & ""
            ' Takes the padding string GetSpace returns for the title's length and replaces every
            ' space with a dash. The resulting rule is as long as the title, and one is written
            ' above the title and one below it to box it in.
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))


            i = 2
            ' Major section titles are underlined with dashes and sub-headings with dots; every
            ' section below follows this pattern, followed by a blank row between sections.
            sRow = "Main / TDS"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            i = 7
            ' When StartingFromDate is null, ten blanks are put in its place so "End Date" keeps
            ' its column. EndingDate has no such guard and relies only on the & "" concatenation.
            sRow = "Contra GL A/c     : " & GetNumStr(RsCur.Item("ContraGLAccount") & "", 0, 15) & GetSpace(5) & _
                   "A/c Type/Scheme Started Date : " & IIf(IsDBNull(RsCur.Item("StartingFromDate")), GetSpace(10), RsCur.Item("StartingFromDate")) & GetSpace(5) & _
                   "End Date : " & RsCur.Item("EndingDate") & ""
            StringToRs(rs, sRow)
            sRow = "No Of Joint Names : " & GetNumStr(RsCur.Item("NoOfJointNames") & "", 0, 3) & GetSpace(5) & _
                   "Account Type Scheme Live ? :" & GetSpace(5) & _
                   "Scheme/Nature Fixed/Recurring/Daily : " & RsCur.Item("SchemeNature")
            StringToRs(rs, sRow)
            sRow = ""
            StringToRs(rs, sRow)
            i = 5
            sRow = "TDS DETAILS"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' Each Y/N is Y only when the column's Val is exactly 1; 0, 2 or a null column all
            ' print N.
            sRow = "TDS Calculation On Interest : " & IIf(Val(RsCur.Item("CalculateTDS") & "") = 1, "Y", "N") & GetSpace(5) & _
                   "TDS Payble GL A/c : " & GetNumStr(RsCur.Item("TDSPayableGLAccount") & "", 0, 15) & GetSpace(5) & _
                   "TDS Maturity To Be Calculate : " & IIf(Val(RsCur.Item("TDSMaturityCalculation") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            sRow = ""
            StringToRs(rs, sRow)
            i = 2
            sRow = "Interest"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            i = 5
            sRow = "TERM DEPOSIT"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            sRow = "Cumulative / Non Cumulative : "
            ' Every branch adds exactly 15 characters ("NON-CUMMULATIVE" is 15 long, and the
            ' shorter words are padded with spaces), so "Application / Provision" starts at the
            ' same column whatever the code. Any code other than 1 to 3 prints as blanks.
            Select Case Val(RsCur.Item("CummulativeNoncummulative") & "")
                Case 1
                    sRow = sRow & "CUMMULATIVE    "
                Case 2
                    sRow = sRow & "NON-CUMMULATIVE"
                Case 3
                    sRow = sRow & "BOTH           "
                Case Else
                    sRow = sRow & GetSpace(15)
            End Select

            ' The five separating spaces are added after the Select so they sit outside the
            ' fixed-width field.
            sRow = sRow & GetSpace(5) & "Application / Provision : "

            ' Fixed width of 11 characters ("Application" length); 1 means Application, 2 means
            ' Provision, and anything else is left blank.
            Select Case Val(RsCur.Item("InterestApplicationProvision") & "")
                Case 1
                    sRow = sRow & "Application"
                Case 2
                    sRow = sRow & "Provision  "
                Case Else
                    sRow = sRow & GetSpace(11)
            End Select
            StringToRs(rs, sRow)
            ' The second argument to GetNumStr is 0 for counts, days and account numbers and 2 for
            ' amounts and rates throughout this method; the third argument differs by field.
            sRow = "Last Forward Int. Cheque No : " & GetNumStr(RsCur.Item("LastFwdIntChqNo") & "", 0, 7) & GetSpace(5) & _
                    "Interet Rest : "

            ' Interest rest codes 1 to 4 map to Monthly, Quarterly, Half Yearly and Yearly, each
            ' padded to 11 characters like "Half Yearly", so "Interest Days / Year" lines up; any
            ' other value becomes 11 blanks.
            Select Case Val(RsCur.Item("InterestRest") & "")
                Case 1
                    sRow = sRow & "Monthly    "
                Case 2
                    sRow = sRow & "Quarterly  "
                Case 3
                    sRow = sRow & "Half Yearly"
                Case 4
                    sRow = sRow & "Yearly     "
                Case Else
                    sRow = sRow & GetSpace(11)
            End Select

            ' YearDaysForIntCal is printed as a whole number, so a stored 365 appears as the day
            ' count with no decimals.
            sRow = sRow & GetSpace(5) & _
                   "Interest Days / Year : " & GetNumStr(RsCur.Item("YearDaysForIntCal") & "", 0, 3)
            StringToRs(rs, sRow)
            sRow = "Intr Payable/Provision GL A/c : " & GetNumStr(RsCur.Item("InterestPayableAccount") & "", 0, 15) & GetSpace(3) & _
                   "Intr Debit PL A/c : " & GetNumStr(RsCur.Item("InterestPaidAccount") & "", 0, 15)
            StringToRs(rs, sRow)
            ' Open-ended and floating flags follow the same rule: only a value of 1 shows Y.
            sRow = "Forward Intr Cheque GL A/c : " & GetNumStr(RsCur.Item("FwdIntChequeGLAC") & "", 0, 15) & GetSpace(5) & _
                   "Is Open Ended Date : " & IIf(Val(RsCur.Item("IsOpenEndedFD") & "") = 1, "Y", "N") & GetSpace(5) & _
                   "Is Floating FD? : " & IIf(Val(RsCur.Item("IsFloatingFD") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)

            sRow = ""
            i = 2
            StringToRs(rs, sRow)
            sRow = "Renewal"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            i = 5
            sRow = "TERM DEPOSIT"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' Starts the renewal rules block; these lines stay under the "Renewal" / "TERM
            ' DEPOSIT" headings written just above.
            sRow = "Extension Allowed Before Any Interest Provision   : " & IIf(Val(RsCur.Item("ExtensionAllows") & "") = 1, "Y", "N") & GetSpace(5) & _
                "Auto Payment In Lien A/c Upon Maturity : " & IIf(Val(RsCur.Item("AutoPaymentofLien") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)

            ' Renewal counts and day limits are printed as whole numbers with 0 decimals.
            sRow = "Max No Of Times Of Automatic Renewal : " & GetNumStr(RsCur.Item("NoofAutomaticRenewal") & "", 0, 3) & GetSpace(5) & _
                    "No Of Days Not More Than Total Period Of Renewals : " & GetNumStr(RsCur.Item("TotalRenewalPeriodNotMoreThan") & "", 0, 3)
            StringToRs(rs, sRow)

            sRow = "Min Days Of Deposit After As Of Date Renewals : " & GetNumStr(RsCur.Item("MinDaysAfterRenewal") & "", 0, 3) & GetSpace(3) & _
                    "Min. Days For Prematrured Withdrawal From AOD Renewals : " & GetNumStr(RsCur.Item("MinDaysPrematuredWithdrawl") & "", 0, 3)
            StringToRs(rs, sRow)
            ' RevSweepType is shown here as Y/N. The Flexi section below prints the same column
            ' again as "Immediate" or an empty string.
            sRow = "Renewal FD Receipt Print : " & IIf(Val(RsCur.Item("RenewFDReceiptPrint") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Renewal FD Advice Print : " & IIf(Val(RsCur.Item("RenewFDAdvicePrint") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Rev. Sweep Type : " & IIf(Val(RsCur.Item("RevSweepType") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)

            sRow = "Premature Allow          : " & IIf(Val(RsCur.Item("PrematureAllow") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Forward Interest Cheque : " & IIf(Val(RsCur.Item("ForwardIntCheque") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            ' FDODDiffIntRate is the only rate in this section printed with two decimals.
            sRow = "FD OD Different Interest Rate : " & GetNumStr(RsCur.Item("FDODDiffIntRate") & "", 2, 6) & GetSpace(5) & _
                    "Conversion Allowed From Scheme To Scheme : " & IIf(Val(RsCur.Item("ConversionAllows") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            ' "Auto Renew" is derived rather than stored. It is Y whenever NoofAutomaticRenewal is
            ' above zero, so a limit of 3 prints Y, and 0 or null prints N.
            sRow = "Allow To Renew Deposit (By Party Demand) : " & IIf(Val(RsCur.Item("RenewDepositAfterMaturity") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Auto Renew Deposit (By Bank Demand) : " & IIf(Val(RsCur.Item("NoofAutomaticRenewal") & "") > 0, "Y", "N")
            StringToRs(rs, sRow)
            ' Appends the raw column value with no Val or GetNumStr formatting, so it prints
            ' exactly as stored in RenewDepositAfterMaturity, which is the same column tested as a
            ' flag two lines above.
            sRow = "Renewal After Day From Maturity Date : " & RsCur("RenewDepositAfterMaturity")
            StringToRs(rs, sRow)

            sRow = ""
            StringToRs(rs, sRow)
            i = 2
            sRow = "Recuring Deposit"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            i = 7
            ' YearCompleteAmount is printed as an amount with two decimals, next to the RD-to-FD
            ' auto transfer flag.
            sRow = "After Matured RD Auto Transfer In FD : " & IIf(Val(RsCur.Item("AutoTransferFromRDToFd") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Min. Amt. Year To Be Treated As Complete : " & GetNumStr(RsCur.Item("YearCompleteAmount") & "", 2, 16)
            StringToRs(rs, sRow)
            sRow = "Late Installment Counrdate Or 99 For Deposit Date : " & GetNumStr(RsCur.Item("LateInstallmentCutOffDays") & "", 0, 3) & GetSpace(5) & _
                    "Late Installment Penalty Pattern No/0=Nil : " & GetNumStr(RsCur.Item("LateInstallmentPenalPattern") & "", 0, 3)
            StringToRs(rs, sRow)
            sRow = "Maturity Days After Last Installment Paid : " & GetNumStr(RsCur.Item("MatDaysAfterLastInst") & "", 0, 3) & GetSpace(5) & _
                    "Max. No Of Installment : " & GetNumStr(RsCur.Item("MaxInstallmentForInterest") & "", 0, 3)
            StringToRs(rs, sRow)
            sRow = "Max. Amt. For Interest Calculation : " & GetNumStr(RsCur.Item("MaxAmountForInterest") & "", 2, 16)
            StringToRs(rs, sRow)
            ' Five installment-change month thresholds are joined with commas on one line. A null
            ' threshold still keeps its place between commas, because each value goes through the
            ' & "" idiom first.
            sRow = "Installment Amount Change After This Month From A/c Opend : " & GetNumStr(RsCur.Item("InstallmentChangePeriod1") & "", 0, 3) & "," & GetNumStr(RsCur.Item("InstallmentChangePeriod2") & "", 0, 3) & "," & GetNumStr(RsCur.Item("InstallmentChangePeriod3") & "", 0, 3) & "," & GetNumStr(RsCur.Item("InstallmentChangePeriod4") & "", 0, 3) & "," & GetNumStr(RsCur.Item("InstallmentChangePeriod5") & "", 0, 3)
            StringToRs(rs, sRow)
            sRow = "Installment Amount Increase / Descrese : " & IIf(Val(RsCur.Item("InstallmentIncreaseDescrese") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            StringToRs(rs, "")
            i = 5
            sRow = "RD PREMATURED OPTION"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' Both premature options are independent flags and use the usual equals-1 test.
            sRow = "Want To Truncate Maturity Period : " & IIf(Val(RsCur.Item("TruncateMaturityPeriod") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Want To Treat FD After RD Period : " & IIf(Val(RsCur.Item("TreatFDAfterRD") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)

            sRow = ""
            StringToRs(rs, sRow)
            i = 2
            sRow = "FD/RD/Overdue"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            i = 5
            sRow = "TERM RECURRING"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' The minimum and maximum deposit amounts are formatted identically, so the two values
            ' line up column-wise.
            sRow = "Min. Deposit Amount : " & GetNumStr(RsCur.Item("MinimumAmount") & "", 2, 16) & GetSpace(5) & _
                    "Max. Deposit Amount : " & GetNumStr(RsCur.Item("MaximumAmount") & "", 2, 16)
            StringToRs(rs, sRow)

            sRow = "Deposit Amount In Multiple Of : " & GetNumStr(RsCur.Item("MultipleOfAmount") & "", 2, 12) & GetSpace(5) & _
                    "Want To Calculate Maturity Amount : " & IIf(Val(RsCur.Item("CalculateMaturityAmount") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)

            sRow = "Deposit GL A/c No : " & GetNumStr(RsCur.Item("GLAccountNumber") & "", 0, 15) & GetSpace(5) & _
                    "Auto Transfer Excess Bal SB To FD : " & IIf(Val(RsCur.Item("AutoTransferFromSBToFD") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)

            ' AutoOpeningFromFDToOD is concatenated as is, without numeric formatting, so its
            ' width follows the stored value.
            sRow = "A/c Type Of Advance For Automatic FD Against OD : " & RsCur.Item("AutoOpeningFromFDToOD") & GetSpace(5) & _
                    "Maturity Amount Round Of : " & GetNumStr(RsCur.Item("MaturityAmountRoundOff") & "", 2, 6)
            StringToRs(rs, sRow)
            sRow = ""
            StringToRs(rs, sRow)
            i = 5
            sRow = "OVERDUE"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' Notice days and the overdue GL account share one line. The GL account uses the same
            ' whole-number formatting as the other GL accounts in this method.
            sRow = "Notice To Be Sent Before Maturity Days : " & GetNumStr(RsCur.Item("NoticeToBeSent") & "", 0, 3) & GetSpace(5) & _
                    "Deposit Transfer To Overdue GL A/c : " & GetNumStr(RsCur.Item("OverdueGLAccount") & "", 0, 15)
            StringToRs(rs, sRow)

            sRow = "Interest Transfer To Overdue GL A/c : " & GetNumStr(RsCur.Item("OverdueIntGLAccount") & "", 0, 15) & GetSpace(3) & _
                    "Provision Of Interest On Overdue Deposit : " & IIf(Val(RsCur.Item("ProvisionOfIntOnOverdue") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            sRow = "Overdue Deposit Intr Provison GL A/c : " & GetNumStr(RsCur.Item("OverdueIntGLProvision") & "", 0, 15) & GetSpace(3) & _
                    "Intr Provison By New Rate : " & IIf(Val(RsCur.Item("IntProvisionRateOldNew") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            ' OverdueDays is given more room than the other day counts in this block.
            sRow = "Transfer To Overdue Days After Maturity : " & GetNumStr(RsCur.Item("OverdueDays") & "", 0, 9)
            StringToRs(rs, sRow)
            sRow = ""
            StringToRs(rs, sRow)
            i = 2
            sRow = "Part With. / Statement"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            i = 5
            sRow = "PART WITHDRAWAL"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' Five withdrawal month thresholds are joined by commas; each one is passed to
            ' GetNumStr with its own third argument.
            sRow = "Withdrawal After This Month After A/c Open Date : " & GetNumStr(RsCur.Item("RDwithdrawalAfterThisMonth1") & "", 0, 2) & "," & _
                    GetNumStr(RsCur.Item("RDwithdrawalAfterThisMonth2") & "", 0, 2) & "," & _
                    GetNumStr(RsCur.Item("RDwithdrawalAfterThisMonth3") & "", 0, 3) & "," & _
                    GetNumStr(RsCur.Item("RDwithdrawalAfterThisMonth4") & "", 0, 4) & "," & _
                    GetNumStr(RsCur.Item("RDwithdrawalAfterThisMonth5") & "", 0, 5)
            StringToRs(rs, sRow)
            ' Five maximum-withdrawal percentages are printed in the same order as the month
            ' thresholds above, so the n-th value on each line belongs together.
            sRow = "Maximum Withdrawal % Of Amount : " & GetNumStr(RsCur.Item("MaxWithdrawalAmount1") & "", 0, 2) & "," & _
                    GetNumStr(RsCur.Item("MaxWithdrawalAmount2") & "", 0, 2) & "," & _
                    GetNumStr(RsCur.Item("MaxWithdrawalAmount3") & "", 0, 3) & "," & _
                    GetNumStr(RsCur.Item("MaxWithdrawalAmount4") & "", 0, 4) & "," & _
                    GetNumStr(RsCur.Item("MaxWithdrawalAmount5") & "", 0, 5)
            StringToRs(rs, sRow)
            sRow = "Withdrawal With It's Int. Part : " & IIf(Val(RsCur.Item("WithdrawalWithInterest") & "") = 1, "Y", "N") & GetSpace(3) & _
                    "Min No Of Installment In Part Withdrawal : " & GetNumStr(RsCur.Item("MinOfInstallmentWithdrawal") & "", 0, 4)
            StringToRs(rs, sRow)
            sRow = "Max No Of Installment In Part Withdrawal : " & GetNumStr(RsCur.Item("MaxOfInstallmentWithdrawal") & "", 0, 4) & GetSpace(5) & _
                    "In Multiple Of Installment After Min Withdrawal : " & GetNumStr(RsCur.Item("MultipleOfInstallment") & "", 0, 4)
            StringToRs(rs, sRow)
            ' Five installment limits are printed in the same order as the two lists above.
            sRow = "Max Withdrawal No Of Installment There In : " & GetNumStr(RsCur.Item("MaxWithdrawalInstallment1") & "", 0, 3) & "," & _
                    GetNumStr(RsCur.Item("MaxWithdrawalInstallment2") & "", 0, 3) & "," & _
                    GetNumStr(RsCur.Item("MaxWithdrawalInstallment3") & "", 0, 3) & "," & _
                    GetNumStr(RsCur.Item("MaxWithdrawalInstallment4") & "", 0, 4) & "," & _
                    GetNumStr(RsCur.Item("MaxWithdrawalInstallment5") & "", 0, 5)
            StringToRs(rs, sRow)
            ' Four statement and passbook flags share one row, separated by three spaces instead
            ' of five to keep the line shorter.
            sRow = "Default Statement Type : " & IIf(Val(RsCur.Item("DefStmtType") & "") = 1, "Y", "N") & GetSpace(3) & _
                    "Defrault Statement Frequency : " & IIf(Val(RsCur.Item("DefStmtFreq") & "") = 1, "Y", "N") & GetSpace(3) & _
                    "Statement Allow : " & IIf(Val(RsCur.Item("StatementAllowed") & "") = 1, "Y", "N") & GetSpace(3) & _
                    "Passbook Allowed : " & IIf(Val(RsCur.Item("PassbookAllowed") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            sRow = ""
            StringToRs(rs, sRow)
            i = 2
            sRow = "Transaction / Flexi"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            i = 5
            sRow = "TRANSACTION"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' Credit limits are on this row and debit limits on the next, with matching formats,
            ' so the amounts line up vertically.
            sRow = "Credit Cash/Transaction Limit : " & GetNumStr(RsCur.Item("CrCashTrnsLimit") & "", 2, 14) & GetSpace(5) & _
                    "Credit Other Limit : " & GetNumStr(RsCur.Item("CrOtherLimit") & "", 2, 14)
            StringToRs(rs, sRow)
            sRow = "Debit Cash/Transaction Limit  : " & GetNumStr(RsCur.Item("DrCashTrnsLimit") & "", 2, 14) & GetSpace(5) & _
                    "Debit Other Limit : " & GetNumStr(RsCur.Item("DrOtherLimit") & "", 2, 14)
            StringToRs(rs, sRow)
            ' As with StartingFromDate, a null LastFwdIntChqDate is replaced by ten blanks so the
            ' following fields keep their positions.
            sRow = "Last Fwd. Int Chq. Date : " & IIf(IsDBNull(RsCur.Item("LastFwdIntChqDate")), GetSpace(10), RsCur.Item("LastFwdIntChqDate")) & GetSpace(3) & _
                    "First Entry Cash Allow : " & IIf(Val(RsCur.Item("FirstEntryClgAllowed") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "First Entry Trf. Allow : " & IIf(Val(RsCur.Item("FirstEntryTrfAllowed") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            sRow = "Min. First Entry Cash Amount : " & GetNumStr(RsCur.Item("MinFirstEntryCashAmt") & "", 2, 14) & GetSpace(3) & _
                    "Min. First Entry Clg. Amount : " & GetNumStr(RsCur.Item("MinFirstEntryClgAmt") & "", 2, 14)
            StringToRs(rs, sRow)
            sRow = "Min. First Entry Trf. Amount : " & GetNumStr(RsCur.Item("MinFirstEntryTrfAmt") & "", 2, 14)
            StringToRs(rs, sRow)
            sRow = ""
            StringToRs(rs, sRow)
            i = 5
            sRow = "FLEXI"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' Here RevSweepType prints "Immediate" only when it equals 1; otherwise nothing
            ' follows the label.
            sRow = "Min. Balance For Revenue FD : " & GetNumStr(RsCur.Item("MinBalForRevFD") & "", 2, 14) & GetSpace(5) & _
                   "First Time Min. Bal For FD : " & GetNumStr(RsCur.Item("FirstTimeMinBalForFd") & "", 2, 14) & GetSpace(5) & _
                   "Reverse Sweep :" & IIf(Val(RsCur.Item("RevSweepType") & "") = 1, "Immediate", "")
            StringToRs(rs, sRow)
            sRow = "In Multiple Of Reverse FD   : " & GetNumStr(RsCur.Item("MultipleOfRevFD") & "", 2, 14) & GetSpace(5) & _
                    "Reg. Min Bal For Flexi     : " & GetNumStr(RsCur.Item("RegMinBalForFlexi") & "", 2, 14)
            StringToRs(rs, sRow)
            ' Four sweep flags go on one row, each Y only for a value of 1. The trailing
            ' GetSpace(5) adds blanks at the end of the line.
            sRow = "Sweep Charges : " & IIf(Val(RsCur.Item("SweepCharges") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Reverse Sweep Charges : " & IIf(Val(RsCur.Item("RevSweepCharges") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Sweep Advice Printing : " & IIf(Val(RsCur.Item("SweepAdvPrn") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Reverse Sweep Advice Printing : " & IIf(Val(RsCur.Item("RevSweepAdvPrn") & "") = 1, "Y", "N") & GetSpace(5) & ""
            StringToRs(rs, sRow)

            sRow = ""
            StringToRs(rs, sRow)
            i = 2
            sRow = "Period"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            i = 5
            sRow = "TERM DEPOSIT"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "."))
            i = 7
            ' DepositPeriodUnit is printed unformatted before the minimum and maximum periods.
            sRow = "Deposit Period (Days/Month) : " & RsCur.Item("DepositPeriodUnit") & GetSpace(5) & _
                    "Minimum Deposit Period : " & GetNumStr(RsCur.Item("MinimumPeriod") & "", 0, 3) & GetSpace(5) & _
                    "Maximum Deposit Period : " & GetNumStr(RsCur.Item("MaximumPeriod") & "", 0, 9)
            StringToRs(rs, sRow)
            sRow = "In Step Of Period After Minimum Period : " & GetNumStr(RsCur.Item("InStepOfPeriod") & "", 0, 3) & GetSpace(5) & _
                    "Allow To Change Deposit Period : " & IIf(Val(RsCur.Item("ChangeDepositPeriod") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            sRow = "Allow To Change Interest Rate : " & IIf(Val(RsCur.Item("ChangeInterestDetail") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Allow To Change Computer Value : " & IIf(Val(RsCur.Item("ChangeComputerValue") & "") = 1, "Y", "N")
            StringToRs(rs, sRow)
            ' ReceiptPrinting = 1 prints "Deposit Opening"; any other value, including null,
            ' prints "Receipt Printing".
            sRow = "Issue The Deposit Receipt : " & IIf(Val(RsCur.Item("ReceiptIssue") & "") = 1, "Y", "N") & GetSpace(5) & _
                    "Receipt No Alloting At : " & IIf(Val(RsCur.Item("ReceiptPrinting") & "") = 1, "Deposit Opening", "Receipt Printing")
            StringToRs(rs, sRow)
            ' The receipt line starts empty and each part is added only when its column is not
            ' null.
            sRow = ""
            If Not IsDBNull(RsCur.Item("ReceiptGLAccountNo")) Then
                sRow = "Receipt Stock Maintain GL A/c : " & GetNumStr(RsCur.Item("ReceiptGLAccountNo") & "", 0, 15) & GetSpace(5)
            End If
            If Not IsDBNull(RsCur.Item("ReceiptAlphaCode")) Then
                sRow = sRow & "Receipt Alpha Code : " & GetNumStr(RsCur.Item("ReceiptAlphaCode") & "", 0, 5)
            End If
            ' This row is written even when both receipt columns are null, which leaves a blank
            ' last line.
            StringToRs(rs, sRow)
            ' Reaching this point means every line was written; no path in this method returns
            ' False.
            GetFDAcType = True
            Exit Function
        Catch ex As Exception
            ' Any failure, such as a missing column, is passed with the method name and g_modName
            ' to LANVOVEXError, and the exception it returns is thrown to the caller. Rows already
            ' added to rs before the failure are not removed.
            Throw LANVOVEXError(ex, "GetFDAcType", g_modName, True)
        End Try
    End Function
End Class
