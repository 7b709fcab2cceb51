' Copies the first row of the loaded table rsMain into the standing-instruction properties, one
' column at a time. Each database null is replaced with a default: 0 for numbers and flags, an
' empty string for text, and DBNull.Value for dates. With Option Strict Off, each IIf result (an
' Object) is converted at run time to the type of the property it is assigned to.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Utils.STL.Logging
Imports Solroza.Banking.CBS.Utils.STL.FuncComm
Imports Solroza.Banking.CBS.DBData.dbConData
Imports Solroza.Banking.CBS.DBData.dbSIData
Partial Public Class bStandingInstruction
    Inherits BusinessCommon

    ''' <summary>
    ''' Reads only row 0, so rsMain must already hold the wanted instruction before this is called.
    ''' Any later rows are ignored.
    ''' </summary>
    Private Sub FillProperties()
        Const cFnName As String = "FillProperties"
        Try
            ' dr is a field of the class, not a local, so it still points at this row after the
            ' call. An empty rsMain makes Rows(0) throw here, before any property is set.
            dr = rsMain.Rows(0)
            ' The column is read twice, once for the IsDBNull test and once as the IIf branch,
            ' because IIf evaluates both arguments. So a column missing from rsMain throws even if
            ' its value would be null. For example, a null BranchCode gives BranchCode = 0.
            BranchCode = IIf(IsDBNull(dr("BranchCode")) = True, 0, dr("BranchCode"))
            Code = IIf(IsDBNull(dr("Code")) = True, 0, dr("Code"))
            ' Null dates are passed on as DBNull.Value rather than being turned into a default
            ' date. The receiving property therefore gets the null itself.
            SIdate = IIf(IsDBNull(dr("SIdate")) = True, System.DBNull.Value, dr("SIdate"))
            ExpiryDate = IIf(IsDBNull(dr("ExpiryDate")) = True, System.DBNull.Value, dr("ExpiryDate"))
            CreditTO = IIf(IsDBNull(dr("CreditTO")) = True, 0, dr("CreditTO"))
            CreditAcno = IIf(IsDBNull(dr("CreditAcno")) = True, 0, dr("CreditAcno"))
            DepositNumber = IIf(IsDBNull(dr("DepositNumber")) = True, 0, dr("DepositNumber"))
            NextMaturityDate = IIf(IsDBNull(dr("NextMaturityDate")) = True, System.DBNull.Value, dr("NextMaturityDate"))
            ' Null text columns such as LockerAlpha become an empty string, so later string
            ' handling does not meet DBNull.
            LockerAlpha = IIf(IsDBNull(dr("LockerAlpha")) = True, "", dr("LockerAlpha"))
            LockerNumber = IIf(IsDBNull(dr("LockerNumber")) = True, 0, dr("LockerNumber"))
            DebitAcno = IIf(IsDBNull(dr("DebitAcno")) = True, 0, dr("DebitAcno"))
            FixedVariable = IIf(IsDBNull(dr("FixedVariable")) = True, 0, dr("FixedVariable"))
            GracePeriod = IIf(IsDBNull(dr("GracePeriod")) = True, 0, dr("GracePeriod"))
            Period = IIf(IsDBNull(dr("Period")) = True, 0, dr("Period"))
            TrnType = IIf(IsDBNull(dr("TrnType")) = True, 0, dr("TrnType"))
            Amount = IIf(IsDBNull(dr("Amount")) = True, 0, dr("Amount"))
            ' The column is MinBalance and the property is Minbalance. Visual Basic names are
            ' case-insensitive, so this is only a spelling difference.
            Minbalance = IIf(IsDBNull(dr("MinBalance")) = True, 0, dr("MinBalance"))
            MultipleOf = IIf(IsDBNull(dr("MultipleOf")) = True, 0, dr("MultipleOf"))
            Commission = IIf(IsDBNull(dr("Commission")) = True, 0, dr("Commission"))
            TTcharges = IIf(IsDBNull(dr("TTcharges")) = True, 0, dr("TTcharges"))
            Exchange = IIf(IsDBNull(dr("Exchange")) = True, 0, dr("Exchange"))
            Postage = IIf(IsDBNull(dr("Postage")) = True, 0, dr("Postage"))
            SIcharges = IIf(IsDBNull(dr("SIcharges")) = True, 0, dr("SIcharges"))
            CreditParticulars = IIf(IsDBNull(dr("CreditParticulars")) = True, "", dr("CreditParticulars"))
            DebitParticulars = IIf(IsDBNull(dr("DebitParticulars")) = True, "", dr("DebitParticulars"))
            Remarks = IIf(IsDBNull(dr("Remarks")) = True, "", dr("Remarks"))
            ' Indicator and the other code-like fields default to 0. So a null and a stored 0
            ' cannot be told apart after loading.
            Indicator = IIf(IsDBNull(dr("Indicator")) = True, 0, dr("Indicator"))
            RemBranchCode = IIf(IsDBNull(dr("RemBranchCode")) = True, 0, dr("RemBranchCode"))
            Favouring = IIf(IsDBNull(dr("Favouring")) = True, "", dr("Favouring"))
            LastExecutedOn = IIf(IsDBNull(dr("LastExecutedOn")) = True, System.DBNull.Value, dr("LastExecutedOn"))
            DDCommPattern = IIf(IsDBNull(dr("DDCommPattern")) = True, 0, dr("DDCommPattern"))
            DDExchPattern = IIf(IsDBNull(dr("DDExchPattern")) = True, 0, dr("DDExchPattern"))
            SIChargesCode = IIf(IsDBNull(dr("SIChargesCode")) = True, 0, dr("SIChargesCode"))
            SIPostageCode = IIf(IsDBNull(dr("SIPostageCode")) = True, 0, dr("SIPostageCode"))
            ' The database column Operator is stored in the property Operator_Renamed. Keep this
            ' mapping if either name changes.
            Operator_Renamed = IIf(IsDBNull(dr("Operator")) = True, 0, dr("Operator"))
            Supervisor = IIf(IsDBNull(dr("Supervisor")) = True, 0, dr("Supervisor"))
            Authorised = IIf(IsDBNull(dr("Authorised")) = True, 0, dr("Authorised"))
            SIPriority = IIf(IsDBNull(dr("SIPriority")) = True, 0, dr("SIPriority"))
            ' This column name differs from the property name: SICHGSubPatt fills
            ' SIChargesSubCode, and on the next line SIPostSubPatt fills SIPostageSubCode.
            ' Renaming a column must follow these pairs.
            SIChargesSubCode = IIf(IsDBNull(dr("SICHGSubPatt")) = True, 0, dr("SICHGSubPatt"))
            SIPostageSubCode = IIf(IsDBNull(dr("SIPostSubPatt")) = True, 0, dr("SIPostSubPatt"))
            DDCommSubPattern = IIf(IsDBNull(dr("DDCommSubPattern")) = True, 0, dr("DDCommSubPattern"))
            DDExchSubPattern = IIf(IsDBNull(dr("DDExchSubPattern")) = True, 0, dr("DDExchSubPattern"))
            ' Each voucher-info text field defaults to an empty string when null.
            STCommissionVoucherInfo = IIf(IsDBNull(dr("STCommissionVoucherInfo")) = True, "", dr("STCommissionVoucherInfo"))
            STExchangeVoucherInfo = IIf(IsDBNull(dr("STExchangeVoucherInfo")) = True, "", dr("STExchangeVoucherInfo"))
            STPostageVoucherInfo = IIf(IsDBNull(dr("STPostageVoucherInfo")) = True, "", dr("STPostageVoucherInfo"))
            STSIChargesVoucherInfo = IIf(IsDBNull(dr("STSIChargesVoucherInfo")) = True, "", dr("STSIChargesVoucherInfo"))
            ' The SysCalc amounts default to 0 when null.
            SysCalcCommission = IIf(IsDBNull(dr("SysCalcCommission")) = True, 0, dr("SysCalcCommission"))
            SysCalcExchange = IIf(IsDBNull(dr("SysCalcExchange")) = True, 0, dr("SysCalcExchange"))
            SysCalcPostage = IIf(IsDBNull(dr("SysCalcPostage")) = True, 0, dr("SysCalcPostage"))
            SysCalcSICharges = IIf(IsDBNull(dr("SysCalcSICharges")) = True, 0, dr("SysCalcSICharges"))
            CrossMarking = IIf(IsDBNull(dr("CrossMarking")) = True, 0, dr("CrossMarking"))
            ' Flag columns such as IsForConstituentBank default to the number 0, not False. The
            ' run-time conversion then depends on the type of the property.
            IsForConstituentBank = IIf(IsDBNull(dr("IsForConstituentBank")) = True, 0, dr("IsForConstituentBank"))
            RemConstituentBankCode = IIf(IsDBNull(dr("RemConstituentBankCode")) = True, 0, dr("RemConstituentBankCode"))
            RemConstituentBranchCode = IIf(IsDBNull(dr("RemConstituentBranchCode")) = True, 0, dr("RemConstituentBranchCode"))
            CreationCharges = IIf(IsDBNull(dr("CreationCharges")) = True, 0, dr("CreationCharges"))
            CreationChgCode = IIf(IsDBNull(dr("CreationChgCode")) = True, 0, dr("CreationChgCode"))
            STCreatChgVoucherInfo = IIf(IsDBNull(dr("STCreatChgVoucherInfo")) = True, "", dr("STCreatChgVoucherInfo"))
            UnExecutionChg = IIf(IsDBNull(dr("UnExecutionChg")) = True, 0, dr("UnExecutionChg"))
            unExecChgCode = IIf(IsDBNull(dr("unExecChgCode")) = True, 0, dr("unExecChgCode"))
            STUnExecChgVoucherInfo = IIf(IsDBNull(dr("STUnExecChgVoucherInfo")) = True, "", dr("STUnExecChgVoucherInfo"))
            ECSRefAuto = IIf(IsDBNull(dr("ECSRefAuto")) = True, 0, dr("ECSRefAuto"))
            OverdueOnly = IIf(IsDBNull(dr("OverdueOnly")) = True, 0, dr("OverdueOnly"))
            ' This is the last column read. Every column named in this method must be present in
            ' the result loaded into rsMain, or the exception path below is taken.
            IsFromIB = IIf(IsDBNull(dr("IsFromIB")) = True, 0, dr("IsFromIB"))
        Catch ex As Exception
            ' Any failure above, such as an empty table, a missing column or a bad conversion, is
            ' rethrown through LANVOVEXError with this method and module name.
            Throw LANVOVEXError(ex, cFnName, gModuleName)
        End Try
    End Sub

End Class
