' Moves data between one row of the daily-transaction table rsMain and this object's fields,
' choosing the row by its position. The DataRow overload of FillProperties copies the row column
' by column and replaces each database null with a zero, an empty string or DBNull.Value. The
' parameterless and index overloads only check that rsMain holds the requested row and then pass
' that row to it. FillRs has the same shape and passes a bounds-checked row of rsMain to its
' DataRow overload. A request for a row that does not exist is ignored and raises no error.
Imports System.Transactions
Imports System.Data.SqlClient

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Utils

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Every column is read by name, so a DataRow whose table lacks any of these columns makes
    ''' DataRow.Item throw. There is no Try here, so that exception reaches the caller unwrapped
    ''' unless an index overload made the call. A Nothing row leaves all fields unchanged.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        If IsNothing(dr) Then Exit Sub
        ' IIf evaluates both branches, so the column is read even when it is null, and the Object
        ' result is converted on assignment. The column names do not always match the field names:
        ' Auto goes to Auto_Renamed, Type to TrnType and Operator to Operator_Renamed.
        Auto_Renamed = IIf(IsDBNull(dr.Item("Auto")), 0, dr.Item("Auto"))
        ' Date and time columns fall back to DBNull.Value rather than a default date, so a missing
        ' date can still be told apart from a real one. Numeric columns fall back to 0 and text
        ' columns to an empty string.
        TrnDate = IIf(IsDBNull(dr.Item("TrnDate")), DBNull.Value, dr.Item("TrnDate"))
        BranchCode = IIf(IsDBNull(dr.Item("BranchCode")), 0, dr.Item("BranchCode"))
        AcNo = IIf(IsDBNull(dr.Item("Acno")), 0, dr.Item("Acno"))
        DepositNumber = IIf(IsDBNull(dr.Item("DepositNumber")), 0, dr.Item("DepositNumber"))
        Status = IIf(IsDBNull(dr.Item("Status")), 0, dr.Item("Status"))
        TrnType = IIf(IsDBNull(dr.Item("Type")), 0, dr.Item("Type"))
        CrDr = IIf(IsDBNull(dr.Item("CrDr")), 0, dr.Item("CrDr"))
        Amount = IIf(IsDBNull(dr.Item("Amount")), 0, dr.Item("Amount"))
        WorkingBalance = IIf(IsDBNull(dr.Item("WorkingBalance")), 0, dr.Item("WorkingBalance"))
        Particulars = IIf(IsDBNull(dr.Item("Particulars")), "", dr.Item("Particulars"))
        AcType = IIf(IsDBNull(dr.Item("AcType")), 0, dr.Item("AcType"))
        LedgerNumber = IIf(IsDBNull(dr.Item("LedgerNumber")), 0, dr.Item("LedgerNumber"))
        ChequeNumber = IIf(IsDBNull(dr.Item("ChequeNumber")), 0, dr.Item("ChequeNumber"))
        ChequeAlpha = IIf(IsDBNull(dr.Item("ChequeAlpha")), "", dr.Item("ChequeAlpha"))
        ChequeDate = IIf(IsDBNull(dr.Item("ChequeDate")), DBNull.Value, dr.Item("ChequeDate"))
        PassingIndicator = IIf(IsDBNull(dr.Item("PassingIndicator")), 0, dr.Item("PassingIndicator"))
        LoanAdjIndicator = IIf(IsDBNull(dr.Item("LoanAdjIndicator")), 0, dr.Item("LoanAdjIndicator"))
        FriTransIndicator = IIf(IsDBNull(dr.Item("FriTransIndicator")), 0, dr.Item("FriTransIndicator"))
        VoucherNumber = IIf(IsDBNull(dr.Item("VoucherNumber")), 0, dr.Item("VoucherNumber"))
        VoucherTakenFrom = IIf(IsDBNull(dr.Item("VoucherTakenFrom")), 0, dr.Item("VoucherTakenFrom"))
        VoucherType = IIf(IsDBNull(dr.Item("VoucherType")), 0, dr.Item("VoucherType"))
        ScrollID = IIf(IsDBNull(dr.Item("ScrollID")), 0, dr.Item("ScrollID"))
        TokenID = IIf(IsDBNull(dr.Item("TokenID")), "", dr.Item("TokenID"))
        CashierOption = IIf(IsDBNull(dr.Item("CashierOption")), 0, dr.Item("CashierOption"))
        DenominationFlag = IIf(IsDBNull(dr.Item("DenominationFlag")), 0, dr.Item("DenominationFlag"))
        TDBatchNumber = IIf(IsDBNull(dr.Item("TDBatchNumber")), 0, dr.Item("TDBatchNumber"))
        CashierAuto = IIf(IsDBNull(dr.Item("CashierAuto")), 0, dr.Item("CashierAuto"))
        AdviceFlag = IIf(IsDBNull(dr.Item("AdviceFlag")), 0, dr.Item("AdviceFlag"))
        SystemGenerated = IIf(IsDBNull(dr.Item("SystemGenerated")), 0, dr.Item("SystemGenerated"))
        CorrectionInd = IIf(IsDBNull(dr.Item("CorrectionInd")), 0, dr.Item("CorrectionInd"))
        CorrectionTime = IIf(IsDBNull(dr.Item("CorrectionTime")), DBNull.Value, dr.Item("CorrectionTime"))
        CorrectionOperator = IIf(IsDBNull(dr.Item("CorrectionOperator")), 0, dr.Item("CorrectionOperator"))
        CorrectionAuthoriser = IIf(IsDBNull(dr.Item("CorrectionAuthoriser")), 0, dr.Item("CorrectionAuthoriser"))
        CorrectionNode = IIf(IsDBNull(dr.Item("CorrectionNode")), 0, dr.Item("CorrectionNode"))
        ValueDate = IIf(IsDBNull(dr.Item("ValueDate")), DBNull.Value, dr.Item("ValueDate"))
        PrintedInPassBook = IIf(IsDBNull(dr.Item("PrintedInPassBook")), 0, dr.Item("PrintedInPassBook"))
        EntryTime = IIf(IsDBNull(dr.Item("EntryTime")), DBNull.Value, dr.Item("EntryTime"))
        EntryNode = IIf(IsDBNull(dr.Item("EntryNode")), 0, dr.Item("EntryNode"))
        AuthorisationTime = IIf(IsDBNull(dr.Item("AuthorisationTime")), DBNull.Value, dr.Item("AuthorisationTime"))
        AuthorisationNode = IIf(IsDBNull(dr.Item("AuthorisationNode")), 0, dr.Item("AuthorisationNode"))
        Operator_Renamed = IIf(IsDBNull(dr.Item("Operator")), 0, dr.Item("Operator"))
        Supervisor = IIf(IsDBNull(dr.Item("Supervisor")), 0, dr.Item("Supervisor"))
        Authorised = IIf(IsDBNull(dr.Item("Authorised")), 0, dr.Item("Authorised"))
        mvarChannelID = IIf(IsDBNull(dr.Item("ChannelID")), 0, dr.Item("ChannelID"))
        mvarChannelSubID = IIf(IsDBNull(dr.Item("ChannelSubID")), 0, dr.Item("ChannelSubID"))
        mvarPrintAdvice = IIf(IsDBNull(dr.Item("PrintAdvice")), 0, dr.Item("PrintAdvice"))
        mvarPrintVoucher = IIf(IsDBNull(dr.Item("PrintVoucher")), 0, dr.Item("PrintVoucher"))
        mvarPrintReceipt = IIf(IsDBNull(dr.Item("PrintReceipt")), 0, dr.Item("PrintReceipt"))
        mvarPrintImmediate = IIf(IsDBNull(dr.Item("PrintImmediate")), 0, dr.Item("PrintImmediate"))
        mvarTransactionCode = IIf(IsDBNull(dr.Item("TransactionCode")), 0, dr.Item("TransactionCode"))
        mvarRejectCode = IIf(IsDBNull(dr.Item("RejectCode")), 0, dr.Item("RejectCode"))
        mvarActualCharge = IIf(IsDBNull(dr.Item("ActualCharge")), 0, dr.Item("ActualCharge"))
        ' The zero default is cast to OffLineIndEnum, so the null case yields a typed enum value
        ' just as a stored value would.
        mvarOffLineInd = IIf(IsDBNull(dr.Item("OffLineInd")), CType(0, Enums.EnumClass.OffLineIndEnum), dr.Item("OffLineInd"))
        mvarFundsTrf = IIf(IsDBNull(dr.Item("FundsTrf")), 0, dr.Item("FundsTrf"))
        mvarDeleteFlag = IIf(IsDBNull(dr.Item("DeleteFlag")), 0, dr.Item("DeleteFlag"))
        mvarCurrencyCode = IIf(IsDBNull(dr.Item("CurrencyCode")), "", dr.Item("CurrencyCode"))
        mvarCurrencyRate = IIf(IsDBNull(dr.Item("CurrencyRate")), 0, dr.Item("CurrencyRate"))
        mvarCurrencyAmount = IIf(IsDBNull(dr.Item("CurrencyAmount")), 0, dr.Item("CurrencyAmount"))
    End Sub

    Private Sub FillProperties(ByVal index As Integer)
        Try
            ' Out-of-range requests exit silently. With three rows, index 2 loads the last row,
            ' while index 3 or -1 leaves the fields as they were.
            If index < 0 Then Exit Sub
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            If index > rsMain.Rows.Count - 1 Then Exit Sub

            FillProperties(rsMain.Rows(index))

        Catch ex As Exception
            ' Any failure, including one raised inside the DataRow overload, is rethrown wrapped
            ' with this method's name and the module name g_modName.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            ' This overload always loads the first row, and an empty or Nothing rsMain leaves the
            ' fields untouched.
            FillProperties(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Targets row 0 of rsMain and does nothing when rsMain is Nothing or has no rows. There is no
    ''' Try, so errors from the DataRow overload propagate as raised.
    ''' </summary>
    Private Sub FillRs()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        End If
    End Sub

    Private Sub FillRs(ByVal index As Integer)
        ' The negative check runs before the Nothing check, and the upper bound matches
        ' FillProperties(index), so both accept the same indexes 0 through Rows.Count - 1.
        If index < 0 Then Exit Sub
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            If index > rsMain.Rows.Count - 1 Then Exit Sub
            FillRs(rsMain.Rows(index))
        End If
    End Sub

End Class
