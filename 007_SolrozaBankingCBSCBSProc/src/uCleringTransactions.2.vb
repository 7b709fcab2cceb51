' Loads one clearing transaction record from the DataRow drMain into this object's fields, one
' column at a time. Most columns pass through an IIf null check: a database null becomes 0 for
' numeric and flag columns and an empty string for text columns. Date and time columns either pass
' a null on as DBNull.Value or are copied with no check at all. Option Strict Off lets the Object
' values returned by IIf and DataRow.Item convert implicitly to each field's type.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.CBSGlobalsLN
Imports Solroza.Banking.CBS.CBSProc.modProcs

Partial Public Class uCleringTransactions
    Inherits BusinessCommon

#Region "Routines"

    ''' <summary>
    ''' Copies the current drMain row into this object's fields. Every column named here must exist
    ''' in drMain, or the read fails and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        ' The assignments run in order and nothing is rolled back. If one column is missing or
        ' will not convert, fields assigned before it already hold the new row's values while
        ' later fields keep their old ones, so the object can be left half filled when the error
        ' propagates.
        Try
            ' drMain must refer to a row before this is called; if it is Nothing, the first Item
            ' access fails and goes through the same catch.
            With drMain
                'PKey
                Auto_Renamed = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                ' A null here is passed on as DBNull.Value rather than replaced by a default date;
                ' the same holds for ChequeDate, CorrectionTime, EntryTime and AuthorisationTime.
                TrnDate = IIf(IsDBNull(.Item("TrnDate")), DBNull.Value, .Item("TrnDate"))
                BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                ' DataRow lookup by name falls back to a case-insensitive match, so the spelling
                ' Acno still finds a column named AcNo if no exact match exists.
                AcNo = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Item("DepositNumber")), 0, .Item("DepositNumber"))
                Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))

                ' TrnType is read from the column named Type, not a column named TrnType.
                TrnType = IIf(IsDBNull(.Item("Type")), 0, .Item("Type"))
                ClgType = IIf(IsDBNull(.Item("ClgType")), 0, .Item("ClgType"))
                CrDr = IIf(IsDBNull(.Item("CrDr")), 0, .Item("CrDr"))
                Amount = IIf(IsDBNull(.Item("Amount")), 0, .Item("Amount"))

                BankCode = IIf(IsDBNull(.Item("BankCode")), 0, .Item("BankCode"))
                ClgBranch = IIf(IsDBNull(.Item("ClgBranch")), 0, .Item("ClgBranch"))
                CreditMultiIndicator = IIf(IsDBNull(.Item("CreditMultiIndicator")), 0, .Item("CreditMultiIndicator"))
                Marking = IIf(IsDBNull(.Item("Marking")), 0, .Item("Marking"))

                ReasonCode = IIf(IsDBNull(.Item("ReasonCode")), 0, .Item("ReasonCode"))
                ReturnIndicator = IIf(IsDBNull(.Item("ReturnIndicator")), 0, .Item("ReturnIndicator"))
                ReturnCharges = IIf(IsDBNull(.Item("ReturnCharges")), 0, .Item("ReturnCharges"))
                ' Text columns default to an empty string, so Particulars, DrawerName,
                ' ChequeAlpha, RefNo, RefDesc and PartyName are never left as DBNull by this
                ' method.
                Particulars = IIf(IsDBNull(.Item("Particulars")), "", .Item("Particulars"))
                drawername = IIf(IsDBNull(.Item("DrawerName")), "", .Item("DrawerName"))

                LocalHome = IIf(IsDBNull(.Item("LocalHome")), 0, .Item("LocalHome"))
                AcType = IIf(IsDBNull(.Item("AcType")), 0, .Item("AcType"))
                LedgerNumber = IIf(IsDBNull(.Item("LedgerNumber")), 0, .Item("LedgerNumber"))
                ChequeNumber = IIf(IsDBNull(.Item("ChequeNumber")), 0, .Item("ChequeNumber"))
                ChequeAlpha = IIf(IsDBNull(.Item("ChequeAlpha")), "", .Item("ChequeAlpha"))
                ChequeDate = IIf(IsDBNull(.Item("ChequeDate")), DBNull.Value, .Item("ChequeDate"))
                GovtHead = IIf(IsDBNull(.Item("GovtHead")), 0, .Item("GovtHead"))
                GovtSubHead = IIf(IsDBNull(.Item("GovtSubHead")), 0, .Item("GovtSubHead"))
                RefNo = IIf(IsDBNull(.Item("RefNo")), "", .Item("RefNo"))
                RefDesc = IIf(IsDBNull(.Item("RefDesc")), "", .Item("RefDesc"))
                PartyName = IIf(IsDBNull(.Item("PartyName")), "", .Item("PartyName"))

                PassingIndicator = IIf(IsDBNull(.Item("PassingIndicator")), 0, .Item("PassingIndicator"))
                LoanAdjIndicator = IIf(IsDBNull(.Item("LoanAdjIndicator")), 0, .Item("LoanAdjIndicator"))
                FriTransIndicator = IIf(IsDBNull(.Item("FriTransIndicator")), 0, .Item("FriTransIndicator"))

                VoucherNumber = IIf(IsDBNull(.Item("VoucherNumber")), 0, .Item("VoucherNumber"))
                VoucherTakenFrom = IIf(IsDBNull(.Item("VoucherTakenFrom")), 0, .Item("VoucherTakenFrom"))
                VoucherType = IIf(IsDBNull(.Item("VoucherType")), 0, .Item("VoucherType"))
                ScrollID = IIf(IsDBNull(.Item("ScrollID")), 0, .Item("ScrollID"))
                TDBatchNumber = IIf(IsDBNull(.Item("TDBatchNumber")), 0, .Item("TDBatchNumber"))

                AdviceFlag = IIf(IsDBNull(.Item("AdviceFlag")), 0, .Item("AdviceFlag"))
                SystemGenerated = IIf(IsDBNull(.Item("SystemGenerated")), 0, .Item("SystemGenerated"))
                CorrectionInd = IIf(IsDBNull(.Item("CorrectionInd")), 0, .Item("CorrectionInd"))
                CorrectionTime = IIf(IsDBNull(.Item("CorrectionTime")), DBNull.Value, .Item("CorrectionTime"))
                CorrectionOperator = IIf(IsDBNull(.Item("CorrectionOperator")), 0, .Item("CorrectionOperator"))
                CorrectionAuthoriser = IIf(IsDBNull(.Item("CorrectionAuthoriser")), 0, .Item("CorrectionAuthoriser"))
                CorrectionNode = IIf(IsDBNull(.Item("CorrectionNode")), 0, .Item("CorrectionNode"))
                ' ValueDate is copied without a null check, so a DBNull in the row is handed to
                ' the field unchanged.
                ValueDate = .Item("ValueDate")
                ValueAuto = IIf(IsDBNull(.Item("ValueAuto")), 0, .Item("ValueAuto"))

                PrintedInPassBook = IIf(IsDBNull(.Item("PrintedInPassBook")), 0, .Item("PrintedInPassBook"))
                LockTrn = IIf(IsDBNull(.Item("LockTrn")), 0, .Item("LockTrn"))
                EntryTime = IIf(IsDBNull(.Item("EntryTime")), DBNull.Value, .Item("EntryTime"))
                EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                AuthorisationTime = IIf(IsDBNull(.Item("AuthorisationTime")), DBNull.Value, .Item("AuthorisationTime"))
                AuthorisationNode = IIf(IsDBNull(.Item("AuthorisationNode")), 0, .Item("AuthorisationNode"))
                Operator_Renamed = IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator"))
                Supervisor = IIf(IsDBNull(.Item("Supervisor")), 0, .Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))

                mvarChannelID = IIf(IsDBNull(.Item("ChannelID")), 0, .Item("ChannelID"))
                mvarChannelSubID = IIf(IsDBNull(.Item("ChannelSubID")), 0, .Item("ChannelSubID"))

                'Income Collection summary additions
                mvarLotNo = IIf(IsDBNull(.Item("LotNo")), 0, .Item("LotNo"))
                ' LotDate is copied raw like ValueDate, while LotNo and LotMerged fall back to 0
                ' when null.
                mvarLotDate = .Item("LotDate")
                mvarLotMerged = IIf(IsDBNull(.Item("LotMerged")), 0, .Item("LotMerged"))

                'Clearing Transaction additions
                mvarRejectCode = IIf(IsDBNull(.Item("RejectCode")), 0, .Item("RejectCode"))

                ' Each of the four loan recovery parts defaults to 0 on its own. A row with only
                ' LoanRecInterest filled yields 0 for principal, charges and penalty.
                mvarLoanRecPrinciple = IIf(IsDBNull(.Item("LoanRecPrinciple")), 0, .Item("LoanRecPrinciple"))
                mvarLoanRecCharges = IIf(IsDBNull(.Item("LoanRecCharges")), 0, .Item("LoanRecCharges"))
                mvarLoanRecPenal = IIf(IsDBNull(.Item("LoanRecPenal")), 0, .Item("LoanRecPenal"))
                mvarLoanRecInterest = IIf(IsDBNull(.Item("LoanRecInterest")), 0, .Item("LoanRecInterest"))

                'For Utility Bills Payments.
                UtilServiceType = IIf(IsDBNull(.Item("UtilServiceType")), 0, .Item("UtilServiceType"))
                UtilBillNo = IIf(IsDBNull(.Item("UtilBillNo")), "", .Item("UtilBillNo"))
                ' UtilBillDate and UtilRefDate are copied raw, so a null bill date reaches the
                ' field as DBNull.
                UtilBillDate = .Item("UtilBillDate")
                UtilRefDate = .Item("UtilRefDate")

                'GOVT Payements Adds....
                GovtFromDate = .Item("GovtFromDate")
                GovtToDate = .Item("GovtToDate")
                FundsTrf = IIf(IsDBNull(.Item("FundsTrf")), 0, .Item("FundsTrf"))
                ReturnPattern = IIf(IsDBNull(.Item("ReturnPattern")), "", .Item("ReturnPattern"))
                ReturnSubPattern = IIf(IsDBNull(.Item("ReturnSubPattern")), "", .Item("ReturnSubPattern"))

                DeleteFlag = IIf(IsDBNull(.Item("DeleteFlag")), 0, .Item("DeleteFlag"))

                'Multicurrency Add
                mvarCurrencyCode = IIf(IsDBNull(.Item("CurrencyCode")), "", .Item("CurrencyCode"))
                mvarCurrencyRate = IIf(IsDBNull(.Item("CurrencyRate")), 0, .Item("CurrencyRate"))
                mvarCurrencyAmount = IIf(IsDBNull(.Item("CurrencyAmount")), 0, .Item("CurrencyAmount"))

            End With
        Catch ex As Exception
            ' The caught exception is passed with this method's name and g_modName to
            ' LANVOVEXError, and whatever that returns is thrown in its place.
            Throw basGen.LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

#End Region

End Class
