' Copies one row of a DataTable of daily-transaction data into this object's members, reading each
' column by name and substituting a default wherever the cell holds DBNull. Numeric and flag
' columns fall back to 0, text columns to "", and the date and time columns keep DBNull.Value.
' Option Strict Off lets each Object returned by IIf be converted implicitly into the member's
' declared type, so a value that cannot convert fails at run time rather than at compile time.
Option Strict Off
Option Explicit On

Partial Public Class uDailyTransactions
    Inherits BusinessCommon
    '+---------------------------------------------------------------------------+
    '|   Declaration of private variables for mapping the database fields        |
    '+---------------------------------------------------------------------------+
    '+---------------------------------------------------------------------------+
    '|   private method to assign values to the class variable by resultset      |
    '+---------------------------------------------------------------------------+
    Private Sub FillPropertiesByRs(ByRef rs As DataTable, ByVal intRowPos As Integer)
        ' intRowPos must be a valid index into rs.Rows, and every column named below must exist in
        ' the table, or the lookup throws before any later member is set; members assigned before
        ' the failing column keep their new values.
        With rs
            ' IIf is a function, so both the DBNull test and the Item read always run; this is
            ' harmless here because reading a null cell does not throw. The "Auto" column feeds
            ' Auto_Renamed, so a search for the column name alone will not find this member.
            Auto_Renamed = IIf(IsDBNull(.Rows(intRowPos).Item("Auto")), 0, .Rows(intRowPos).Item("Auto"))
            ' Date columns are not given a default date: a null TrnDate stays DBNull.Value. Any
            ' code reading TrnDate must test for DBNull before treating it as a date.
            TrnDate = IIf(IsDBNull(.Rows(intRowPos).Item("TrnDate")), DBNull.Value, .Rows(intRowPos).Item("TrnDate"))
            BranchCode = IIf(IsDBNull(.Rows(intRowPos).Item("BranchCode")), 0, .Rows(intRowPos).Item("BranchCode"))
            ' The column is read as "Acno" while the member is AcNo. DataTable column lookup by
            ' name is case-insensitive when no other column differs only by case.
            AcNo = IIf(IsDBNull(.Rows(intRowPos).Item("Acno")), 0, .Rows(intRowPos).Item("Acno"))
            DepositNumber = IIf(IsDBNull(.Rows(intRowPos).Item("DepositNumber")), 0, .Rows(intRowPos).Item("DepositNumber"))
            Status = IIf(IsDBNull(.Rows(intRowPos).Item("Status")), 0, .Rows(intRowPos).Item("Status"))
            ' The column named "Type" lands in TrnType, so the table's schema and the member names
            ' do not match one-to-one.
            TrnType = IIf(IsDBNull(.Rows(intRowPos).Item("Type")), 0, .Rows(intRowPos).Item("Type"))
            CrDr = IIf(IsDBNull(.Rows(intRowPos).Item("CrDr")), 0, .Rows(intRowPos).Item("CrDr"))
            ' Amount and WorkingBalance default to 0 on null. A missing amount therefore reads as
            ' a zero-value transaction rather than being flagged as absent.
            Amount = IIf(IsDBNull(.Rows(intRowPos).Item("Amount")), 0, .Rows(intRowPos).Item("Amount"))
            WorkingBalance = IIf(IsDBNull(.Rows(intRowPos).Item("WorkingBalance")), 0, .Rows(intRowPos).Item("WorkingBalance"))
            ' Text columns default to "" instead of DBNull. For example, a null Particulars yields
            ' an empty string that callers can use without a null check.
            Particulars = IIf(IsDBNull(.Rows(intRowPos).Item("Particulars")), "", .Rows(intRowPos).Item("Particulars"))
            AcType = IIf(IsDBNull(.Rows(intRowPos).Item("AcType")), 0, .Rows(intRowPos).Item("AcType"))
            LedgerNumber = IIf(IsDBNull(.Rows(intRowPos).Item("LedgerNumber")), 0, .Rows(intRowPos).Item("LedgerNumber"))
            ChequeNumber = IIf(IsDBNull(.Rows(intRowPos).Item("ChequeNumber")), 0, .Rows(intRowPos).Item("ChequeNumber"))
            ChequeAlpha = IIf(IsDBNull(.Rows(intRowPos).Item("ChequeAlpha")), "", .Rows(intRowPos).Item("ChequeAlpha"))
            ' ChequeDate follows the same rule as the other dates. An entry with no cheque keeps
            ' DBNull here, while ChequeNumber becomes 0 and ChequeAlpha becomes "".
            ChequeDate = IIf(IsDBNull(.Rows(intRowPos).Item("ChequeDate")), DBNull.Value, .Rows(intRowPos).Item("ChequeDate"))
            PassingIndicator = IIf(IsDBNull(.Rows(intRowPos).Item("PassingIndicator")), 0, .Rows(intRowPos).Item("PassingIndicator"))
            LoanAdjIndicator = IIf(IsDBNull(.Rows(intRowPos).Item("LoanAdjIndicator")), 0, .Rows(intRowPos).Item("LoanAdjIndicator"))
            FriTransIndicator = IIf(IsDBNull(.Rows(intRowPos).Item("FriTransIndicator")), 0, .Rows(intRowPos).Item("FriTransIndicator"))
            VoucherNumber = IIf(IsDBNull(.Rows(intRowPos).Item("VoucherNumber")), 0, .Rows(intRowPos).Item("VoucherNumber"))
            VoucherTakenFrom = IIf(IsDBNull(.Rows(intRowPos).Item("VoucherTakenFrom")), 0, .Rows(intRowPos).Item("VoucherTakenFrom"))
            VoucherType = IIf(IsDBNull(.Rows(intRowPos).Item("VoucherType")), 0, .Rows(intRowPos).Item("VoucherType"))
            ScrollID = IIf(IsDBNull(.Rows(intRowPos).Item("ScrollID")), 0, .Rows(intRowPos).Item("ScrollID"))
            TokenID = IIf(IsDBNull(.Rows(intRowPos).Item("TokenID")), "", .Rows(intRowPos).Item("TokenID"))
            CashierOption = IIf(IsDBNull(.Rows(intRowPos).Item("CashierOption")), 0, .Rows(intRowPos).Item("CashierOption"))
            DenominationFlag = IIf(IsDBNull(.Rows(intRowPos).Item("DenominationFlag")), 0, .Rows(intRowPos).Item("DenominationFlag"))
            TDBatchNumber = IIf(IsDBNull(.Rows(intRowPos).Item("TDBatchNumber")), 0, .Rows(intRowPos).Item("TDBatchNumber"))
            CashierAuto = IIf(IsDBNull(.Rows(intRowPos).Item("CashierAuto")), 0, .Rows(intRowPos).Item("CashierAuto"))
            AdviceFlag = IIf(IsDBNull(.Rows(intRowPos).Item("AdviceFlag")), 0, .Rows(intRowPos).Item("AdviceFlag"))
            SystemGenerated = IIf(IsDBNull(.Rows(intRowPos).Item("SystemGenerated")), 0, .Rows(intRowPos).Item("SystemGenerated"))
            CorrectionInd = IIf(IsDBNull(.Rows(intRowPos).Item("CorrectionInd")), 0, .Rows(intRowPos).Item("CorrectionInd"))
            ' CorrectionTime, ValueDate, EntryTime and AuthorisationTime also keep DBNull when
            ' empty, so only these date and time members can hold DBNull after the fill.
            CorrectionTime = IIf(IsDBNull(.Rows(intRowPos).Item("CorrectionTime")), DBNull.Value, .Rows(intRowPos).Item("CorrectionTime"))
            CorrectionOperator = IIf(IsDBNull(.Rows(intRowPos).Item("CorrectionOperator")), 0, .Rows(intRowPos).Item("CorrectionOperator"))
            CorrectionAuthoriser = IIf(IsDBNull(.Rows(intRowPos).Item("CorrectionAuthoriser")), 0, .Rows(intRowPos).Item("CorrectionAuthoriser"))
            CorrectionNode = IIf(IsDBNull(.Rows(intRowPos).Item("CorrectionNode")), 0, .Rows(intRowPos).Item("CorrectionNode"))
            ValueDate = IIf(IsDBNull(.Rows(intRowPos).Item("ValueDate")), DBNull.Value, .Rows(intRowPos).Item("ValueDate"))
            PrintedInPassBook = IIf(IsDBNull(.Rows(intRowPos).Item("PrintedInPassBook")), 0, .Rows(intRowPos).Item("PrintedInPassBook"))
            EntryTime = IIf(IsDBNull(.Rows(intRowPos).Item("EntryTime")), DBNull.Value, .Rows(intRowPos).Item("EntryTime"))
            EntryNode = IIf(IsDBNull(.Rows(intRowPos).Item("EntryNode")), 0, .Rows(intRowPos).Item("EntryNode"))
            AuthorisationTime = IIf(IsDBNull(.Rows(intRowPos).Item("AuthorisationTime")), DBNull.Value, .Rows(intRowPos).Item("AuthorisationTime"))
            AuthorisationNode = IIf(IsDBNull(.Rows(intRowPos).Item("AuthorisationNode")), 0, .Rows(intRowPos).Item("AuthorisationNode"))
            ' The "Operator" column feeds Operator_Renamed, matching the Auto_Renamed pattern
            ' above.
            Operator_Renamed = IIf(IsDBNull(.Rows(intRowPos).Item("Operator")), 0, .Rows(intRowPos).Item("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(intRowPos).Item("Supervisor")), 0, .Rows(intRowPos).Item("Supervisor"))
            Authorised = IIf(IsDBNull(.Rows(intRowPos).Item("Authorised")), 0, .Rows(intRowPos).Item("Authorised"))
            ' From here to the end, values are written straight into mvar-prefixed fields instead
            ' of through a named member. Any logic attached to a property for these fields does
            ' not run during the fill.
            mvarChannelID = IIf(IsDBNull(.Rows(intRowPos).Item("ChannelID")), 0, .Rows(intRowPos).Item("ChannelID"))
            mvarChannelSubID = IIf(IsDBNull(.Rows(intRowPos).Item("ChannelSubID")), 0, .Rows(intRowPos).Item("ChannelSubID"))
            mvarPrintAdvice = IIf(IsDBNull(.Rows(intRowPos).Item("PrintAdvice")), 0, .Rows(intRowPos).Item("PrintAdvice"))
            mvarPrintVoucher = IIf(IsDBNull(.Rows(intRowPos).Item("PrintVoucher")), 0, .Rows(intRowPos).Item("PrintVoucher"))
            mvarPrintReceipt = IIf(IsDBNull(.Rows(intRowPos).Item("PrintReceipt")), 0, .Rows(intRowPos).Item("PrintReceipt"))
            mvarPrintImmediate = IIf(IsDBNull(.Rows(intRowPos).Item("PrintImmediate")), 0, .Rows(intRowPos).Item("PrintImmediate"))
            mvarTransactionCode = IIf(IsDBNull(.Rows(intRowPos).Item("TransactionCode")), 0, .Rows(intRowPos).Item("TransactionCode"))
            mvarRejectCode = IIf(IsDBNull(.Rows(intRowPos).Item("RejectCode")), 0, .Rows(intRowPos).Item("RejectCode"))
            mvarActualCharge = IIf(IsDBNull(.Rows(intRowPos).Item("ActualCharge")), 0, .Rows(intRowPos).Item("ActualCharge"))
            mvarOffLineInd = IIf(IsDBNull(.Rows(intRowPos).Item("OffLineInd")), 0, .Rows(intRowPos).Item("OffLineInd"))
            mvarFundsTrf = IIf(IsDBNull(.Rows(intRowPos).Item("FundsTrf")), 0, .Rows(intRowPos).Item("FundsTrf"))
            mvarDeleteFlag = IIf(IsDBNull(.Rows(intRowPos).Item("DeleteFlag")), 0, .Rows(intRowPos).Item("DeleteFlag"))
            ' CurrencyCode is the only one of the mvar fields that defaults to "". Every other
            ' mvar field falls back to 0.
            mvarCurrencyCode = IIf(IsDBNull(.Rows(intRowPos).Item("CurrencyCode")), "", .Rows(intRowPos).Item("CurrencyCode"))
            ' A null CurrencyRate becomes 0, so any later arithmetic that divides by the rate
            ' would divide by zero for such rows.
            mvarCurrencyRate = IIf(IsDBNull(.Rows(intRowPos).Item("CurrencyRate")), 0, .Rows(intRowPos).Item("CurrencyRate"))
            mvarCurrencyAmount = IIf(IsDBNull(.Rows(intRowPos).Item("CurrencyAmount")), 0, .Rows(intRowPos).Item("CurrencyAmount"))
        End With
    End Sub
End Class
