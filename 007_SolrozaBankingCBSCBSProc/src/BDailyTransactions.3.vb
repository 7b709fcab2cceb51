' Loads one daily-transaction record into the bDailyTransactions object by reading the first row
' of the rsMain table and copying each column into a matching property or field. Every column is
' null-checked: a database null becomes 0 for numeric and flag columns, an empty string for text
' columns, and DBNull.Value for date and time columns. Option Strict Off lets the Object returned
' by IIf be converted implicitly to each member's type. The amount and the entry operator, node
' and time are also copied into separate members, so the loaded values remain after the main ones
' are reassigned. Any failure, including an empty rsMain, is rethrown with the procedure name
' attached.
Option Strict Off
Option Explicit On


Imports System.Transactions
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Data

Partial Public Class bDailyTransactions
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    'Data structure for class bDailyTransactions

    'Data structure for collection rsMain
    ' Local copy

    Private Sub FillProperties()
        ' Passed to LANVOVEXError in the Catch block so the rethrown error names this procedure.
        Const lc_strProcName As String = "FillProperties"

        ' rsMain must hold at least one row; with none, the first .Rows(0) access throws before
        ' anything is assigned. A failure part-way, such as a value that cannot convert to its
        ' member's type, leaves the members assigned before it already set.
        Try

            ' Only row 0 is read, and any further rows in rsMain are ignored.
            With rsMain

                ' IIf evaluates both arguments before choosing, so each column is read twice, and
                ' a null item is read without error either way. Column names do not always match
                ' member names: Auto fills TrnAuto and Type fills TrnType.
                TrnAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                ' Date columns default to DBNull.Value rather than a DateTime, so TrnDate,
                ' ChequeDate, CorrectionTime, ValueDate, EntryTime and AuthorisationTime must
                ' accept a null marker; a null TrnDate column leaves TrnDate holding DBNull.Value.
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), System.DBNull.Value, .Rows(0).Item("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")), 0, .Rows(0).Item("DepositNumber"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                TrnType = IIf(IsDBNull(.Rows(0).Item("Type")), 0, .Rows(0).Item("Type"))
                CrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, .Rows(0).Item("CrDr"))
                Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                ' Taken right after Amount is set, so OldTrnAmount equals the stored amount, for
                ' example 500 when the column holds 500, or 0 when it is null.
                OldTrnAmount = Amount
                WorkingBalance = IIf(IsDBNull(.Rows(0).Item("WorkingBalance")), 0, .Rows(0).Item("WorkingBalance"))
                Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                AcType = IIf(IsDBNull(.Rows(0).Item("AcType")), 0, .Rows(0).Item("AcType"))
                LedgerNumber = IIf(IsDBNull(.Rows(0).Item("LedgerNumber")), 0, .Rows(0).Item("LedgerNumber"))
                ChequeNumber = IIf(IsDBNull(.Rows(0).Item("ChequeNumber")), 0, .Rows(0).Item("ChequeNumber"))
                ChequeAlpha = IIf(IsDBNull(.Rows(0).Item("ChequeAlpha")), "", .Rows(0).Item("ChequeAlpha"))
                ChequeDate = IIf(IsDBNull(.Rows(0).Item("ChequeDate")), System.DBNull.Value, .Rows(0).Item("ChequeDate"))
                PassingIndicator = IIf(IsDBNull(.Rows(0).Item("PassingIndicator")), 0, .Rows(0).Item("PassingIndicator"))
                LoanAdjIndicator = IIf(IsDBNull(.Rows(0).Item("LoanAdjIndicator")), 0, .Rows(0).Item("LoanAdjIndicator"))
                FriTransIndicator = IIf(IsDBNull(.Rows(0).Item("FriTransIndicator")), 0, .Rows(0).Item("FriTransIndicator"))
                VoucherNumber = IIf(IsDBNull(.Rows(0).Item("VoucherNumber")), 0, .Rows(0).Item("VoucherNumber"))
                VoucherTakenFrom = IIf(IsDBNull(.Rows(0).Item("VoucherTakenFrom")), 0, .Rows(0).Item("VoucherTakenFrom"))
                VoucherType = IIf(IsDBNull(.Rows(0).Item("VoucherType")), 0, .Rows(0).Item("VoucherType"))
                ScrollID = IIf(IsDBNull(.Rows(0).Item("ScrollID")), 0, .Rows(0).Item("ScrollID"))
                TokenID = IIf(IsDBNull(.Rows(0).Item("TokenID")), "", .Rows(0).Item("TokenID"))
                CashierOption = IIf(IsDBNull(.Rows(0).Item("CashierOption")), 0, .Rows(0).Item("CashierOption"))
                DenominationFlag = IIf(IsDBNull(.Rows(0).Item("DenominationFlag")), 0, .Rows(0).Item("DenominationFlag"))
                TDBatchNumber = IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")), 0, .Rows(0).Item("TDBatchNumber"))
                CashierAuto = IIf(IsDBNull(.Rows(0).Item("CashierAuto")), 0, .Rows(0).Item("CashierAuto"))
                AdviceFlag = IIf(IsDBNull(.Rows(0).Item("AdviceFlag")), 0, .Rows(0).Item("AdviceFlag"))
                SystemGenerated = IIf(IsDBNull(.Rows(0).Item("SystemGenerated")), 0, .Rows(0).Item("SystemGenerated"))
                CorrectionInd = IIf(IsDBNull(.Rows(0).Item("CorrectionInd")), 0, .Rows(0).Item("CorrectionInd"))
                CorrectionTime = IIf(IsDBNull(.Rows(0).Item("CorrectionTime")), System.DBNull.Value, .Rows(0).Item("CorrectionTime"))
                CorrectionOperator = IIf(IsDBNull(.Rows(0).Item("CorrectionOperator")), 0, .Rows(0).Item("CorrectionOperator"))
                CorrectionAuthoriser = IIf(IsDBNull(.Rows(0).Item("CorrectionAuthoriser")), 0, .Rows(0).Item("CorrectionAuthoriser"))
                CorrectionNode = IIf(IsDBNull(.Rows(0).Item("CorrectionNode")), 0, .Rows(0).Item("CorrectionNode"))
                ValueDate = IIf(IsDBNull(.Rows(0).Item("ValueDate")), System.DBNull.Value, .Rows(0).Item("ValueDate"))
                PrintedInPassBook = IIf(IsDBNull(.Rows(0).Item("PrintedInPassBook")), 0, .Rows(0).Item("PrintedInPassBook"))
                EntryTime = IIf(IsDBNull(.Rows(0).Item("EntryTime")), System.DBNull.Value, .Rows(0).Item("EntryTime"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                AuthorisationTime = IIf(IsDBNull(.Rows(0).Item("AuthorisationTime")), System.DBNull.Value, .Rows(0).Item("AuthorisationTime"))
                AuthorisationNode = IIf(IsDBNull(.Rows(0).Item("AuthorisationNode")), 0, .Rows(0).Item("AuthorisationNode"))
                ' The Operator column fills OperatorID, and the same column is read again below
                ' for the original entry operator.
                OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                mvarChannelID = IIf(IsDBNull(.Rows(0).Item("ChannelID")), 0, .Rows(0).Item("ChannelID"))
                mvarChannelSubID = IIf(IsDBNull(.Rows(0).Item("ChannelSubID")), 0, .Rows(0).Item("ChannelSubID"))
                mvarPrintAdvice = IIf(IsDBNull(.Rows(0).Item("PrintAdvice")), 0, .Rows(0).Item("PrintAdvice"))
                mvarPrintVoucher = IIf(IsDBNull(.Rows(0).Item("PrintVoucher")), 0, .Rows(0).Item("PrintVoucher"))
                mvarPrintReceipt = IIf(IsDBNull(.Rows(0).Item("PrintReceipt")), 0, .Rows(0).Item("PrintReceipt"))
                mvarPrintImmediate = IIf(IsDBNull(.Rows(0).Item("PrintImmediate")), 0, .Rows(0).Item("PrintImmediate"))
                mvarTransactionCode = IIf(IsDBNull(.Rows(0).Item("TransactionCode")), 0, .Rows(0).Item("TransactionCode"))
                mvarRejectCode = IIf(IsDBNull(.Rows(0).Item("RejectCode")), 0, .Rows(0).Item("RejectCode"))
                mvarActualCharge = IIf(IsDBNull(.Rows(0).Item("ActualCharge")), 0, .Rows(0).Item("ActualCharge"))
                ' The null default is cast to OffLineIndEnum, so the fallback is that enum's zero
                ' value rather than a plain integer.
                mvarOffLineInd = IIf(IsDBNull(.Rows(0).Item("OffLineInd")), CType(0, Solroza.Banking.CBS.Enums.EnumClass.OffLineIndEnum), .Rows(0).Item("OffLineInd"))
                mvarFundsTrf = IIf(IsDBNull(.Rows(0).Item("FundsTrf")), 0, .Rows(0).Item("FundsTrf"))
                mvarDeleteFlag = IIf(IsDBNull(.Rows(0).Item("DeleteFlag")), 0, .Rows(0).Item("DeleteFlag"))
                ' The currency code falls back to "" while rate and amount fall back to 0, so a
                ' row with no currency data yields "", 0 and 0.
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                mvarCurrencyRate = IIf(IsDBNull(.Rows(0).Item("CurrencyRate")), 0, .Rows(0).Item("CurrencyRate"))
                mvarCurrencyAmount = IIf(IsDBNull(.Rows(0).Item("CurrencyAmount")), 0, .Rows(0).Item("CurrencyAmount"))

                'copy entry operator and node and entrytime
                mvarOrgEntryOperator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                ' Reads the same columns as OperatorID, EntryNode and EntryTime above, so these
                ' three members start equal to them; e.g. an EntryNode of 3 sets both EntryNode
                ' and mvarOrgEntryNode to 3.
                mvarOrgEntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                mvarOrgEntryTime = IIf(IsDBNull(.Rows(0).Item("EntryTime")), System.DBNull.Value, .Rows(0).Item("EntryTime"))

            End With

        Catch ex As Exception
            ' Rethrows through LANVOVEXError with the procedure and module names, so callers see where
            ' the load failed.
            Throw LANVOVEXError(ex, lc_strProcName, g_modName)
        End Try

    End Sub

End Class
