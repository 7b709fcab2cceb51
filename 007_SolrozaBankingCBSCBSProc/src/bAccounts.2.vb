' Loads one account record into the bAccounts object: FillProperties reads the first row of the
' rsMain table and copies each column into a matching property or field. Each value is checked for
' null first, so a DBNull becomes a neutral default instead of reaching the member. rsMain must
' already hold the account's row before the method runs; the method only reads it and never
' queries or changes it. Any failure is rethrown through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Solroza.Banking.CBS.Data
Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Private, so only code inside bAccounts can call it, and that code must load rsMain first.
    ''' Only row 0 is read. Any further rows are ignored, so the object reflects whichever row the
    ''' table lists first.
    ''' </summary>
    Private Sub FillProperties()
        ' Declared up front so that the Catch clause below can bind the caught exception to it.
        Dim exErr As Exception
        Try
            With rsMain
                ' Every line follows one pattern. IIf evaluates both of its arguments, so the
                ' column is always read, even when it is null. The chosen Object is then converted
                ' to the member's type on assignment. Example: a DBNull BranchCode yields 0, and a
                ' stored 12 yields 12.
                BranchCode = VB.IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                AcNo = VB.IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                AcType = VB.IIf(IsDBNull(.Rows(0)("Actype")), 0, .Rows(0)("Actype"))
                BaseType = VB.IIf(IsDBNull(.Rows(0)("BaseType")), 0, .Rows(0)("BaseType"))
                CustomerNumber = VB.IIf(IsDBNull(.Rows(0)("CustomerNumber")), 0, .Rows(0)("CustomerNumber"))
                ' Text columns default to an empty string instead of 0, so a null Name becomes "".
                Name = VB.IIf(IsDBNull(.Rows(0)("Name")), "", .Rows(0)("Name"))
                ' Date columns keep DBNull.Value instead of a default date. A missing OpeningDate
                ' therefore stays distinct from any real date. StatementDate, ClosingDate,
                ' InActiveDate, InActiveUptoDate, ReActiveDate and NextStmtDate are handled the
                ' same way.
                OpeningDate = VB.IIf(IsDBNull(.Rows(0)("OpeningDate")), DBNull.Value, .Rows(0)("OpeningDate"))
                Ledger = VB.IIf(IsDBNull(.Rows(0)("Ledger")), 0, .Rows(0)("Ledger"))
                Status = VB.IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                OperationMode = VB.IIf(IsDBNull(.Rows(0)("OperationMode")), 0, .Rows(0)("OperationMode"))
                OpeningBalance = VB.IIf(IsDBNull(.Rows(0)("OpeningBalance")), 0, .Rows(0)("OpeningBalance"))
                StatementFrequency = VB.IIf(IsDBNull(.Rows(0)("StatementFrequency")), 0, .Rows(0)("StatementFrequency"))
                StatementDate = VB.IIf(IsDBNull(.Rows(0)("StatementDate")), DBNull.Value, .Rows(0)("StatementDate"))
                ' The column is named Operator, but its value is stored in OperatorID. The column
                ' name and the member name differ only here.
                OperatorID = VB.IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = VB.IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Authorised = VB.IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                ClosingDate = VB.IIf(IsDBNull(.Rows(0)("ClosingDate")), DBNull.Value, .Rows(0)("ClosingDate"))
                StatementInd = VB.IIf(IsDBNull(.Rows(0)("StatementInd")), 0, .Rows(0)("StatementInd"))
                IsInActive = VB.IIf(IsDBNull(.Rows(0)("IsInActive")), 0, .Rows(0)("IsInActive"))
                InActiveDate = VB.IIf(IsDBNull(.Rows(0)("InActiveDate")), DBNull.Value, .Rows(0)("InActiveDate"))
                InActiveUptoDate = VB.IIf(IsDBNull(.Rows(0)("InActiveUptoDate")), DBNull.Value, .Rows(0)("InActiveUptoDate"))
                AutoReActive = VB.IIf(IsDBNull(.Rows(0)("AutoReActive")), 0, .Rows(0)("AutoReActive"))
                ReActiveDate = VB.IIf(IsDBNull(.Rows(0)("ReActiveDate")), DBNull.Value, .Rows(0)("ReActiveDate"))
                ' Each of the many Process columns that follow defaults to 0 when null. A null
                ' therefore reads the same as a stored 0, and later code cannot tell the two
                ' apart.
                GeneralDetProccess = VB.IIf(IsDBNull(.Rows(0)("GeneralDetProccess")), 0, .Rows(0)("GeneralDetProccess"))
                JointProcess = VB.IIf(IsDBNull(.Rows(0)("JointProcess")), 0, .Rows(0)("JointProcess"))
                NomineesProcess = VB.IIf(IsDBNull(.Rows(0)("NomineesProcess")), 0, .Rows(0)("NomineesProcess"))
                SignatoriesProcess = VB.IIf(IsDBNull(.Rows(0)("SignatoriesProcess")), 0, .Rows(0)("SignatoriesProcess"))
                RemarksProcess = VB.IIf(IsDBNull(.Rows(0)("RemarksProcess")), 0, .Rows(0)("RemarksProcess"))
                PowerofAttProcess = VB.IIf(IsDBNull(.Rows(0)("PowerofAttProcess")), 0, .Rows(0)("PowerofAttProcess"))
                StatCodesProcess = VB.IIf(IsDBNull(.Rows(0)("StatCodesProcess")), 0, .Rows(0)("StatCodesProcess"))
                LimitSecProcess = VB.IIf(IsDBNull(.Rows(0)("LimitSecProcess")), 0, .Rows(0)("LimitSecProcess"))
                SuretyProcess = VB.IIf(IsDBNull(.Rows(0)("SuretyProcess")), 0, .Rows(0)("SuretyProcess"))
                LoanDetailsProcess = VB.IIf(IsDBNull(.Rows(0)("LoanDetailsProcess")), 0, .Rows(0)("LoanDetailsProcess"))
                DisbProcess = VB.IIf(IsDBNull(.Rows(0)("DisbProcess")), 0, .Rows(0)("DisbProcess"))
                RepaySchProcess = VB.IIf(IsDBNull(.Rows(0)("RepaySchProcess")), 0, .Rows(0)("RepaySchProcess"))
                TDLinkProcess = VB.IIf(IsDBNull(.Rows(0)("TDLinkProcess")), 0, .Rows(0)("TDLinkProcess"))
                ChargesProcess = VB.IIf(IsDBNull(.Rows(0)("ChargesProcess")), 0, .Rows(0)("ChargesProcess"))
                DrIntProcess = VB.IIf(IsDBNull(.Rows(0)("DrIntProcess")), 0, .Rows(0)("DrIntProcess"))
                CrIntProcess = VB.IIf(IsDBNull(.Rows(0)("CrIntProcess")), 0, .Rows(0)("CrIntProcess"))
                PenalIntProcess = VB.IIf(IsDBNull(.Rows(0)("PenalIntProcess")), 0, .Rows(0)("PenalIntProcess"))
                PenalIntCalcProcess = VB.IIf(IsDBNull(.Rows(0)("PenalIntCalcProcess")), 0, .Rows(0)("PenalIntCalcProcess"))
                AgClgIntProcess = VB.IIf(IsDBNull(.Rows(0)("AgClgIntProcess")), 0, .Rows(0)("AgClgIntProcess"))
                DailyDepositProcess = VB.IIf(IsDBNull(.Rows(0)("DailyDepositProcess")), 0, .Rows(0)("DailyDepositProcess"))
                ProcessOver = VB.IIf(IsDBNull(.Rows(0)("ProcessOver")), 0, .Rows(0)("ProcessOver"))
                LastProcess = VB.IIf(IsDBNull(.Rows(0)("LastProcess")), 0, .Rows(0)("LastProcess"))
                NextStmtDate = VB.IIf(IsDBNull(.Rows(0)("NextStmtDate")), DBNull.Value, .Rows(0)("NextStmtDate"))
                LastCorrectionOpr = VB.IIf(IsDBNull(.Rows(0)("LastCorrectionOpr")), 0, .Rows(0)("LastCorrectionOpr"))
                ClosingAmount = VB.IIf(IsDBNull(.Rows(0)("ClosingAmount")), 0, .Rows(0)("ClosingAmount"))
                ClosingCrDr = VB.IIf(IsDBNull(.Rows(0)("ClosingCrDr")), 0, .Rows(0)("ClosingCrDr"))
                ClosingChequeNo = VB.IIf(IsDBNull(.Rows(0)("ClosingChequeNo")), 0, .Rows(0)("ClosingChequeNo"))
                ' Unlike the other columns, this one is tested with IsDate rather than IsDBNull.
                ' DBNull becomes DBNull.Value, and so does any value IsDate rejects, such as text
                ' that is not a date. Only a value that IsDate accepts passes through.
                ClosingChequeDate = VB.IIf(IsDate(.Rows(0)("ClosingChequeDate")) = False, DBNull.Value, .Rows(0)("ClosingChequeDate"))
                ClosingTrsfAcNo = VB.IIf(IsDBNull(.Rows(0)("ClosingTrsfAcNo")), 0, .Rows(0)("ClosingTrsfAcNo"))
                ClosingOperator = VB.IIf(IsDBNull(.Rows(0)("ClosingOperator")), 0, .Rows(0)("ClosingOperator"))
                ' The column is looked up by a lowercase name. DataRow's by-name lookup falls back
                ' to a case-insensitive match, so a column stored as ClosingSupervisor is still
                ' found. The same applies to isacssmof and closingReason below.
                ClosingSupervisor = VB.IIf(IsDBNull(.Rows(0)("closingsupervisor")), 0, .Rows(0)("closingsupervisor"))
                IsClosingAuthorised = VB.IIf(IsDBNull(.Rows(0)("IsClosingAuthorised")), 0, .Rows(0)("IsClosingAuthorised"))
                OldStatus = VB.IIf(IsDBNull(.Rows(0)("OldStatus")), 0, .Rows(0)("OldStatus"))
                ClosingBranch = VB.IIf(IsDBNull(.Rows(0)("ClosingBranch")), 0, .Rows(0)("ClosingBranch"))
                DailyTrnNo = VB.IIf(IsDBNull(.Rows(0)("DailyTrnNo")), 0, .Rows(0)("DailyTrnNo"))
                AllowAccessFromOtherBranch = VB.IIf(IsDBNull(.Rows(0)("AllowAccessFromOtherBranch")), 0, .Rows(0)("AllowAccessFromOtherBranch"))
                ' From here on, most values are written to m- and mvar-prefixed members instead of
                ' the names used above. CurrencyCode, EefcaCurr and AcnoCardNo are text columns
                ' and default to "".
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                mvarIsForexAppl = IIf(IsDBNull(.Rows(0)("IsForexAppl")), 0, .Rows(0)("IsForexAppl"))
                mvarEefcaCurr = IIf(IsDBNull(.Rows(0)("EefcaCurr")), "", .Rows(0)("EefcaCurr"))
                mvarEefcaPer = IIf(IsDBNull(.Rows(0)("EefcaPer")), 0, .Rows(0)("EefcaPer"))
                mvarCombinedLimitFlag = IIf(IsDBNull(.Rows(0)("CombinedLimitFlag")), 0, .Rows(0)("CombinedLimitFlag"))
                mvarNetBankingAllow = IIf(IsDBNull(.Rows(0)("NetBankingAllow")), 0, .Rows(0)("NetBankingAllow"))
                mvarNetBankingTransAllow = IIf(IsDBNull(.Rows(0)("NetBankingTransAllow")), 0, .Rows(0)("NetBankingTransAllow"))
                mvarAcnoCardNo = IIf(IsDBNull(.Rows(0)("AcnoCardNo")), "", .Rows(0)("AcnoCardNo"))
                ' EntryNode and AuthoNode default to 0 when null, like the numeric columns above.
                mEntryNode = VB.IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                mAuthoNode = VB.IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                ' OpeningTime and AuthoDateTime use Nothing, not DBNull.Value, for a null. These
                ' two members therefore carry Nothing where the date columns above carry
                ' DBNull.Value.
                mOpeningTime = VB.IIf(IsDBNull(.Rows(0)("OpeningTime")), Nothing, .Rows(0)("OpeningTime"))
                mAuthoDateTime = VB.IIf(IsDBNull(.Rows(0)("AuthoDateTime")), Nothing, .Rows(0)("AuthoDateTime"))
                ' The values from here to the end of the list come from a mix of numeric flags and
                ' codes. Each defaults to 0, except BalanceVisibleLevel.
                mvarIMFCode = IIf(IsDBNull(.Rows(0)("IMFCode")), 0, .Rows(0)("IMFCode"))
                SocietyAcNo = IIf(IsDBNull(.Rows(0)("SocietyAcNo")), 0, .Rows(0)("SocietyAcNo"))
                SocietyMember = IIf(IsDBNull(.Rows(0)("SocietyMember")), 0, .Rows(0)("SocietyMember"))
                NRBCode = IIf(IsDBNull(.Rows(0)("NRBCode")), 0, .Rows(0)("NRBCode"))
                IsMOF = IIf(IsDBNull(.Rows(0)("IsMOF")), 0, .Rows(0)("IsMOF"))
                IsMultiCurrency = IIf(IsDBNull(.Rows(0)("IsMultiCurrency")), 0, .Rows(0)("IsMultiCurrency"))
                ' BalanceVisibleLevel defaults to the text "0" instead of the number 0 used for
                ' the other numeric columns. The conversion to the member's type happens on
                ' assignment, as for every other line.
                BalanceVisibleLevel = IIf(IsDBNull(.Rows(0)("BalanceVisibleLevel")), "0", .Rows(0)("BalanceVisibleLevel"))
                SignAtAccount = IIf(IsDBNull(.Rows(0)("SignAtAccount")), 0, .Rows(0)("SignAtAccount"))
                mvarIsAcssMof = IIf(IsDBNull(.Rows(0)("isacssmof")), 0, .Rows(0)("isacssmof"))
                mvarBalanceHideForOtherBranch = IIf(IsDBNull(.Rows(0)("BalanceHideForOtherBranch")), 0, .Rows(0)("BalanceHideForOtherBranch"))
                mvarCapitalAmount = IIf(IsDBNull(.Rows(0)("CapitalAmount")), 0, .Rows(0)("CapitalAmount"))
                mvarBankShare = IIf(IsDBNull(.Rows(0)("BankShare")), 0, .Rows(0)("BankShare"))
                ' closingReason defaults to 0, so an account with no recorded reason looks the
                ' same as one whose stored reason is 0.
                mvarclosingReason = IIf(IsDBNull(.Rows(0)("closingReason")), 0, .Rows(0)("closingReason"))
                mvarStmtMode = IIf(IsDBNull(.Rows(0)("StmtMode")), 0, .Rows(0)("StmtMode"))
                mvarDefContact = IIf(IsDBNull(.Rows(0)("DefContact")), 0, .Rows(0)("DefContact"))
                ' IsKYC is the last column copied. Like the other flags, a null here reads as 0,
                ' the same as a stored 0.
                mvarIsKYC = IIf(IsDBNull(.Rows(0)("IsKYC")), 0, .Rows(0)("IsKYC"))
            End With
        Catch exErr
            ' Any failure is rethrown through LANVOVEXError, tagged with the method name and
            ' gModuleName. This includes an empty rsMain, a missing column or a failed conversion.
            ' Fields assigned before the failing line keep their new values, so the object can be
            ' left partly filled.
            Throw LANVOVEXError(exErr, "FillProperties", gModuleName)
        End Try
    End Sub


End Class
