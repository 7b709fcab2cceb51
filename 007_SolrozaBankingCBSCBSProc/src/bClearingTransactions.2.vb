' Copies one clearing transaction row from the shared table rsMain into this object's properties
' and backing fields, so the rest of bClearingTransactions can work with typed values instead of
' the raw row. FillProperties reads only the first row, so rsMain must be filled before the call,
' and any rows after the first are ignored. Null columns get a default: zero for numbers and
' flags, an empty string for text, or DBNull.Value for most dates. Any failure is rewrapped
' through LANVOVEXError with the method and module names.
Imports System.Data.SqlClient

Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class bClearingTransactions : Inherits BusinessCommon

#Region "Properties"

#Region "Private Properties"

#End Region 'Private Properties

#Region "Public Properties"

#End Region 'Public Properties

#End Region 'Properties

#Region "Private Methods"

    ''' <summary>
    ''' Needs rsMain to hold at least one row with every column named below. An empty table or a
    ''' missing or misspelt column throws before all fields are set, so the object can be left
    ''' partly filled when the error reaches the caller.
    ''' </summary>
    Private Sub FillProperties()
        Try

            ' Every line follows the same pattern, IIf(IsDBNull(x), default, x). IIf evaluates
            ' both branches, so the cell is read twice, and it returns Object, which is then
            ' converted to the type of the target property. For example, a null Amount gives 0,
            ' and a stored 1500.25 gives 1500.25.
            With rsMain
                ' The column is named Auto, but the value is stored in TrnAuto.
                TrnAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                ' Date columns default to DBNull.Value rather than to a date, so TrnDate,
                ' ChequeDate, CorrectionTime, EntryTime and AuthorisationTime can hold DBNull
                ' after loading, and code that reads them must allow for it.
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")), 0, .Rows(0).Item("DepositNumber"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                ' The column is named Type, but the value is stored in TrnType.
                TrnType = IIf(IsDBNull(.Rows(0).Item("Type")), 0, .Rows(0).Item("Type"))
                ClgType = IIf(IsDBNull(.Rows(0).Item("ClgType")), 0, .Rows(0).Item("ClgType"))
                CrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, .Rows(0).Item("CrDr"))
                Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                BankCode = IIf(IsDBNull(.Rows(0).Item("BankCode")), 0, .Rows(0).Item("BankCode"))
                ClgBranch = IIf(IsDBNull(.Rows(0).Item("ClgBranch")), 0, .Rows(0).Item("ClgBranch"))
                CreditMultiIndicator = IIf(IsDBNull(.Rows(0).Item("CreditMultiIndicator")), 0, .Rows(0).Item("CreditMultiIndicator"))
                Marking = IIf(IsDBNull(.Rows(0).Item("Marking")), 0, .Rows(0).Item("Marking"))
                ReasonCode = IIf(IsDBNull(.Rows(0).Item("ReasonCode")), 0, .Rows(0).Item("ReasonCode"))
                ReturnIndicator = IIf(IsDBNull(.Rows(0).Item("ReturnIndicator")), 0, .Rows(0).Item("ReturnIndicator"))
                ReturnCharges = IIf(IsDBNull(.Rows(0).Item("ReturnCharges")), 0, .Rows(0).Item("ReturnCharges"))
                ' Text columns such as Particulars, DrawerName, ChequeAlpha, RefNo, RefDesc and
                ' PartyName default to an empty string, so a null and a stored blank look the same
                ' after loading.
                Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                drawername = IIf(IsDBNull(.Rows(0).Item("DrawerName")), "", .Rows(0).Item("DrawerName"))
                LocalHome = IIf(IsDBNull(.Rows(0).Item("LocalHome")), 0, .Rows(0).Item("LocalHome"))
                AcType = IIf(IsDBNull(.Rows(0).Item("AcType")), 0, .Rows(0).Item("AcType"))
                LedgerNumber = IIf(IsDBNull(.Rows(0).Item("LedgerNumber")), 0, .Rows(0).Item("LedgerNumber"))
                ChequeNumber = IIf(IsDBNull(.Rows(0).Item("ChequeNumber")), 0, .Rows(0).Item("ChequeNumber"))
                ChequeAlpha = IIf(IsDBNull(.Rows(0).Item("ChequeAlpha")), "", .Rows(0).Item("ChequeAlpha"))
                ChequeDate = IIf(IsDBNull(.Rows(0).Item("ChequeDate")), DBNull.Value, .Rows(0).Item("ChequeDate"))
                GovtHead = IIf(IsDBNull(.Rows(0).Item("GovtHead")), 0, .Rows(0).Item("GovtHead"))
                GovtSubHead = IIf(IsDBNull(.Rows(0).Item("GovtSubHead")), 0, .Rows(0).Item("GovtSubHead"))
                RefNo = IIf(IsDBNull(.Rows(0).Item("RefNo")), "", .Rows(0).Item("RefNo"))
                RefDesc = IIf(IsDBNull(.Rows(0).Item("RefDesc")), "", .Rows(0).Item("RefDesc"))
                PartyName = IIf(IsDBNull(.Rows(0).Item("PartyName")), "", .Rows(0).Item("PartyName"))
                PassingIndicator = IIf(IsDBNull(.Rows(0).Item("PassingIndicator")), 0, .Rows(0).Item("PassingIndicator"))
                LoanAdjIndicator = IIf(IsDBNull(.Rows(0).Item("LoanAdjIndicator")), 0, .Rows(0).Item("LoanAdjIndicator"))
                FriTransIndicator = IIf(IsDBNull(.Rows(0).Item("FriTransIndicator")), 0, .Rows(0).Item("FriTransIndicator"))
                VoucherNumber = IIf(IsDBNull(.Rows(0).Item("VoucherNumber")), 0, .Rows(0).Item("VoucherNumber"))
                VoucherTakenFrom = IIf(IsDBNull(.Rows(0).Item("VoucherTakenFrom")), 0, .Rows(0).Item("VoucherTakenFrom"))
                VoucherType = IIf(IsDBNull(.Rows(0).Item("VoucherType")), 0, .Rows(0).Item("VoucherType"))

                ' ScrollID through Authorised cover batch, correction, entry and authorisation
                ' details. Each follows the same null-to-default rule as the lines above.
                ScrollID = IIf(IsDBNull(.Rows(0).Item("ScrollID")), 0, .Rows(0).Item("ScrollID"))
                TDBatchNumber = IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")), 0, .Rows(0).Item("TDBatchNumber"))
                AdviceFlag = IIf(IsDBNull(.Rows(0).Item("AdviceFlag")), 0, .Rows(0).Item("AdviceFlag"))
                SystemGenerated = IIf(IsDBNull(.Rows(0).Item("SystemGenerated")), 0, .Rows(0).Item("SystemGenerated"))
                CorrectionInd = IIf(IsDBNull(.Rows(0).Item("CorrectionInd")), 0, .Rows(0).Item("CorrectionInd"))
                CorrectionTime = IIf(IsDBNull(.Rows(0).Item("CorrectionTime")), DBNull.Value, .Rows(0).Item("CorrectionTime"))
                CorrectionOperator = IIf(IsDBNull(.Rows(0).Item("CorrectionOperator")), 0, .Rows(0).Item("CorrectionOperator"))
                CorrectionAuthoriser = IIf(IsDBNull(.Rows(0).Item("CorrectionAuthoriser")), 0, .Rows(0).Item("CorrectionAuthoriser"))
                CorrectionNode = IIf(IsDBNull(.Rows(0).Item("CorrectionNode")), 0, .Rows(0).Item("CorrectionNode"))
                ' ValueDate is copied without the DBNull test, so whatever the column holds,
                ' including DBNull, reaches the property unchanged.
                ValueDate = .Rows(0).Item("ValueDate")
                ValueAuto = IIf(IsDBNull(.Rows(0).Item("ValueAuto")), 0, .Rows(0).Item("ValueAuto"))
                PrintedInPassBook = IIf(IsDBNull(.Rows(0).Item("PrintedInPassBook")), 0, .Rows(0).Item("PrintedInPassBook"))
                LockTrn = IIf(IsDBNull(.Rows(0).Item("LockTrn")), 0, .Rows(0).Item("LockTrn"))
                EntryTime = IIf(IsDBNull(.Rows(0).Item("EntryTime")), DBNull.Value, .Rows(0).Item("EntryTime"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                AuthorisationTime = IIf(IsDBNull(.Rows(0).Item("AuthorisationTime")), DBNull.Value, .Rows(0).Item("AuthorisationTime"))
                AuthorisationNode = IIf(IsDBNull(.Rows(0).Item("AuthorisationNode")), 0, .Rows(0).Item("AuthorisationNode"))
                ' The column is named Operator, but the value is stored in OperatorID.
                OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))

                ' From here on, several values go straight into mvar backing fields instead of
                ' through properties. Any logic in the matching property setters is therefore not
                ' run for these values.
                mvarChannelID = IIf(IsDBNull(.Rows(0).Item("ChannelID")), 0, .Rows(0).Item("ChannelID"))
                mvarChannelSubID = IIf(IsDBNull(.Rows(0).Item("ChannelSubID")), 0, .Rows(0).Item("ChannelSubID"))


                ' for lot based processing
                mvarLotNo = IIf(IsDBNull(.Rows(0).Item("LotNo")), 0, .Rows(0).Item("LotNo"))
                ' LotDate is assigned as stored, with no null substitution, unlike LotNo and
                ' LotMerged around it.
                mvarLotDate = .Rows(0).Item("LotDate")
                mvarLotMerged = IIf(IsDBNull(.Rows(0).Item("LotMerged")), 0, .Rows(0).Item("LotMerged"))
                mvarRejectCode = IIf(IsDBNull(.Rows(0).Item("RejectCode")), 0, .Rows(0).Item("RejectCode"))
                ' The four loan recovery amounts (principal, charges, penal and interest) each
                ' default to zero when null.
                mvarLoanRecPrinciple = IIf(IsDBNull(.Rows(0).Item("LoanRecPrinciple")), 0, .Rows(0).Item("LoanRecPrinciple"))
                mvarLoanRecCharges = IIf(IsDBNull(.Rows(0).Item("LoanRecCharges")), 0, .Rows(0).Item("LoanRecCharges"))
                mvarLoanRecPenal = IIf(IsDBNull(.Rows(0).Item("LoanRecPenal")), 0, .Rows(0).Item("LoanRecPenal"))
                mvarLoanRecInterest = IIf(IsDBNull(.Rows(0).Item("LoanRecInterest")), 0, .Rows(0).Item("LoanRecInterest"))
                UtilServiceType = IIf(IsDBNull(.Rows(0).Item("UtilServiceType")), 0, .Rows(0).Item("UtilServiceType"))
                UtilBillNo = IIf(IsDBNull(.Rows(0).Item("UtilBillNo")), "", .Rows(0).Item("UtilBillNo"))
                ' UtilBillDate, UtilRefDate, GovtFromDate and GovtToDate are also copied as
                ' stored, so their targets must be able to accept whatever the column holds.
                UtilBillDate = .Rows(0).Item("UtilBillDate")
                UtilRefDate = .Rows(0).Item("UtilRefDate")
                GovtFromDate = .Rows(0).Item("GovtFromDate")
                GovtToDate = .Rows(0).Item("GovtToDate")
                FundsTrf = IIf(IsDBNull(.Rows(0).Item("FundsTrf")), 0, .Rows(0).Item("FundsTrf"))
                ' ReturnPattern and ReturnSubPattern default to an empty string rather than to
                ' zero.
                ReturnPattern = IIf(IsDBNull(.Rows(0).Item("ReturnPattern")), "", .Rows(0).Item("ReturnPattern"))
                ReturnSubPattern = IIf(IsDBNull(.Rows(0).Item("ReturnSubPattern")), "", .Rows(0).Item("ReturnSubPattern"))
                DeleteFlag = IIf(IsDBNull(.Rows(0).Item("DeleteFlag")), 0, .Rows(0).Item("DeleteFlag"))

                'For Currency based support, v4.1.5
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                ' A null CurrencyRate becomes 0, so a rate of 0 after loading can mean the column
                ' was null.
                mvarCurrencyRate = IIf(IsDBNull(.Rows(0).Item("CurrencyRate")), 0, .Rows(0).Item("CurrencyRate"))
                mvarCurrencyAmount = IIf(IsDBNull(.Rows(0).Item("CurrencyAmount")), 0, .Rows(0).Item("CurrencyAmount"))

                'CC V4.2
                mvarCTSAuto = IIf(IsDBNull(.Rows(0).Item("CTSAuto")), 0, .Rows(0).Item("CTSAuto"))
                ' CTSAuto and FDBookingAuto default to zero when null, like the other counters.
                mvarFDBookingAuto = IIf(IsDBNull(.Rows(0).Item("FDBookingAuto")), 0, .Rows(0).Item("FDBookingAuto"))


            End With

        Catch ex As Exception
            ' Every exception is passed to LANVOVEXError with the method name and gModuleName, and
            ' the returned error is thrown. Callers therefore get the wrapped error, not the
            ' original one.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

#End Region 'Private Methods

End Class
