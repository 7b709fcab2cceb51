' Finds which fields of a standing instruction differ between the saved row and the values held in
' this object, and writes one change-history entry for each differing field. RecordChanges loads
' the saved row for the same Code into a second bStandingInstruction. It then takes the working
' date of the saved row's branch and a new change-history batch number, and compares old against
' new over a fixed list of fields. Every entry from one call shares that batch number, that
' working date, the key "StandingInstruction" and the operator stored on the saved row. The old
' values come from GetRecord, so differences are found only while the saved row still holds the
' values from before the edit.
Imports CBSBase
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports Utilities
Partial Public Class bStandingInstruction
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns True when at least one field differed and was logged. Returns False when nothing
    ''' differed or when no saved row exists for Code. Any exception is rethrown through
    ''' LANVOVEXError, tagged with the method name and gModuleName.
    ''' </summary>
    Private Function RecordChanges() As Boolean
        ' Collects the history entries through AddChanges. The reference is dropped in the Finally
        ' block on every exit path.
        Dim aADODB As New bChangeHistory
        ' A separate instance holds the saved row, so reading it does not overwrite the edited
        ' values held in this object.
        Dim tPSB As New bStandingInstruction
        ' Holds the batch number that every entry written by this call shares, so one save's
        ' changes can be grouped together.
        Dim i As Integer
        ' Holds the working date from FetchWorkingDate, passed unchanged to every AddChanges call.
        Dim NN As Object
        Dim Key As String
        ' A Boolean starts as False, so every path that logs nothing, including the early exit,
        ' returns False.
        Dim ret As Boolean
        Dim aRNO As bRunningNumbers

        Try


            ' Looks up the saved row by the current Code. If none is found, the Else branch exits
            ' at once, so an instruction with no saved row produces no history and no batch
            ' number.
            If tPSB.GetRecord(Code) = True Then
                ret = False
                ' The working date is taken for the saved row's branch, while each entry is filed
                ' under the current BranchCode. The two branches differ only when BranchCode
                ' itself was changed in this edit.
                NN = FetchWorkingDate(tPSB.BranchCode)
                aRNO = New bRunningNumbers
                ' One batch number is drawn per call, before any comparison. A number is therefore
                ' used up whenever the saved row exists, even if no field turns out to differ.
                i = aRNO.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

                ' Inside this block every unqualified name, such as Amount or Code, resolves to
                ' this object's own current value. Only names written with a leading dot would
                ' refer to rsMain.
                With rsMain
                    ' The same key goes into every entry, marking it as belonging to a standing
                    ' instruction.
                    Key = "StandingInstruction"

                    ' Each block below has the same shape. It compares the saved value with the
                    ' current one, and on a difference passes the field name, the old value with
                    ' an "Old <field>:" text, and the new value with a "New <field>:" text. It
                    ' also passes Code twice, NN and the saved operator, with the remaining
                    ' arguments fixed. For example, saved branch 001 and current 002 give one
                    ' entry with 001, "Old BranchCode:001", 002 and "New BranchCode:002".
                    If tPSB.BranchCode <> BranchCode Then
                        aADODB.AddChanges(BranchCode, i, Key, "BranchCode", tPSB.BranchCode, "Old BranchCode:" & tPSB.BranchCode, BranchCode, "New BranchCode:" & BranchCode, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' Appending an empty string turns both sides into text, so the dates are
                    ' compared as strings. The converted text is then written back into the saved
                    ' copy and into this object's own SIdate before logging. A call therefore
                    ' changes SIdate on this object as a side effect.
                    If tPSB.SIdate & "" <> SIdate & "" Then
                        tPSB.SIdate = tPSB.SIdate & ""
                        SIdate = SIdate & ""
                        aADODB.AddChanges(BranchCode, i, Key, "SIdate", tPSB.SIdate, "Old SIDate:" & tPSB.SIdate, SIdate, "New SIdate:" & SIdate, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' Here only the current ExpiryDate is turned into text for the comparison,
                    ' while the saved value is compared as it is. Both are converted and written
                    ' back before logging, so this object's ExpiryDate is also replaced by its
                    ' text form.
                    If tPSB.ExpiryDate <> ExpiryDate & "" Then
                        tPSB.ExpiryDate = tPSB.ExpiryDate & ""
                        ExpiryDate = ExpiryDate & ""
                        aADODB.AddChanges(BranchCode, i, Key, "ExpiryDate", tPSB.ExpiryDate, "Old ExpiryDate:" & tPSB.ExpiryDate, ExpiryDate, "New ExpiryDate:" & ExpiryDate, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' From here on, most fields are compared directly with no text conversion, so
                    ' the result depends on the property types and VB's <> rules for them.
                    If tPSB.CreditTO <> CreditTO Then
                        aADODB.AddChanges(BranchCode, i, Key, "CreditTO", tPSB.CreditTO, "Old CreditTO:" & tPSB.CreditTO, CreditTO, "New CreditTO:" & CreditTO, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.CreditAcno <> CreditAcno Then
                        aADODB.AddChanges(BranchCode, i, Key, "CreditAcno", tPSB.CreditAcno, "Old CreditAcno:" & tPSB.CreditAcno, CreditAcno, "New CreditAcno:" & CreditAcno, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' A change to the deposit number is logged like any other field, with the same
                    ' batch number and key.
                    If tPSB.DepositNumber <> DepositNumber Then
                        aADODB.AddChanges(BranchCode, i, Key, "DepositNumber", tPSB.DepositNumber, "Old DepositNumber:" & tPSB.DepositNumber, DepositNumber, "New DepositNumber:" & DepositNumber, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' The same text conversion and write-back as SIdate apply, so this object's
                    ' NextMaturityDate also ends up holding its text form after the call.
                    If (tPSB.NextMaturityDate & "") <> (NextMaturityDate & "") Then
                        tPSB.NextMaturityDate = tPSB.NextMaturityDate & ""
                        NextMaturityDate = NextMaturityDate & ""
                        aADODB.AddChanges(BranchCode, i, Key, "NextMaturityDate", tPSB.NextMaturityDate, "Old NextMaturityDate:" & tPSB.NextMaturityDate, NextMaturityDate, "New NextMaturityDate:" & NextMaturityDate, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' The locker fields are compared separately, so a change to only one of them
                    ' still gives exactly one entry.
                    If (tPSB.LockerAlpha <> LockerAlpha) Then
                        aADODB.AddChanges(BranchCode, i, Key, "LockerAlpha", tPSB.LockerAlpha, "Old LockerAlpha:" & tPSB.LockerAlpha, LockerAlpha, "New LockerAlpha:" & LockerAlpha, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.LockerNumber <> LockerNumber Then
                        aADODB.AddChanges(BranchCode, i, Key, "LockerNumber", tPSB.LockerNumber, "Old LockerNumber:" & tPSB.LockerNumber, LockerNumber, "New LockerNumber:" & LockerNumber, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' The debit account is compared on its own; a change of both debit and credit
                    ' accounts gives two entries in the same batch.
                    If tPSB.DebitAcno <> DebitAcno Then
                        aADODB.AddChanges(BranchCode, i, Key, "DebitAcno", tPSB.DebitAcno, "Old DebitAcno:" & tPSB.DebitAcno, DebitAcno, "New DebitAcno:" & DebitAcno, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.FixedVariable <> FixedVariable Then
                        aADODB.AddChanges(BranchCode, i, Key, "FixedVariable", tPSB.FixedVariable, "Old FixedVariable:" & tPSB.FixedVariable, FixedVariable, "New FixedVariable:" & FixedVariable, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.GracePeriod <> GracePeriod Then
                        aADODB.AddChanges(BranchCode, i, Key, "GracePeriod", tPSB.GracePeriod, "Old GracePeriod:" & tPSB.GracePeriod, GracePeriod, "New GracePeriod:" & GracePeriod, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.Period <> Period Then
                        aADODB.AddChanges(BranchCode, i, Key, "Period", tPSB.Period, "Old Period:" & tPSB.Period, Period, "New Period:" & Period, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.TrnType <> TrnType Then
                        aADODB.AddChanges(BranchCode, i, Key, "TrnType", tPSB.TrnType, "Old TrnType:" & tPSB.TrnType, TrnType, "New TrnType:" & TrnType, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' Example: a saved Amount of 500 and a current Amount of 750 give the field
                    ' "Amount", old 500 with text "Old Amount:500", and new 750 with text "New
                    ' Amount:750", and ret becomes True. Equal amounts log nothing.
                    If tPSB.Amount <> Amount Then
                        aADODB.AddChanges(BranchCode, i, Key, "Amount", tPSB.Amount, "Old Amount:" & tPSB.Amount, Amount, "New Amount:" & Amount, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' Each charge and limit field below is checked on its own, so editing three of
                    ' them at once adds three entries in the same batch.
                    If tPSB.Minbalance <> Minbalance Then
                        aADODB.AddChanges(BranchCode, i, Key, "Minbalance", tPSB.Minbalance, "Old Minbalance:" & tPSB.Minbalance, Minbalance, "New Minbalance:" & Minbalance, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.MultipleOf <> MultipleOf Then
                        aADODB.AddChanges(BranchCode, i, Key, "MultipleOf", tPSB.MultipleOf, "Old MultipleOf:" & tPSB.MultipleOf, MultipleOf, "New MultipleOf:" & MultipleOf, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.Commission <> Commission Then
                        aADODB.AddChanges(BranchCode, i, Key, "Commission", tPSB.Commission, "Old Commission:" & tPSB.Commission, Commission, "New Commission:" & Commission, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.TTcharges <> TTcharges Then
                        aADODB.AddChanges(BranchCode, i, Key, "TTcharges", tPSB.TTcharges, "Old TTcharges:" & tPSB.TTcharges, TTcharges, "New TTcharges:" & TTcharges, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.Exchange <> Exchange Then
                        aADODB.AddChanges(BranchCode, i, Key, "Exchange", tPSB.Exchange, "Old Exchange:" & tPSB.Exchange, Exchange, "New Exchange:" & Exchange, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.Postage <> Postage Then
                        aADODB.AddChanges(BranchCode, i, Key, "Postage", tPSB.Postage, "Old Postage:" & tPSB.Postage, Postage, "New Postage:" & Postage, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.SIcharges <> SIcharges Then
                        aADODB.AddChanges(BranchCode, i, Key, "SIcharges", tPSB.SIcharges, "Old SIcharges:" & tPSB.SIcharges, SIcharges, "New SIcharges:" & SIcharges, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' The particulars and remarks are compared as whole values, so any difference
                    ' in their text, however small, logs the full old and new values.
                    If (tPSB.CreditParticulars <> CreditParticulars) Then
                        aADODB.AddChanges(BranchCode, i, Key, "CreditParticulars", tPSB.CreditParticulars, "Old CreditParticulars:" & tPSB.CreditParticulars, CreditParticulars, "New CreditParticulars:" & CreditParticulars, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If (tPSB.DebitParticulars <> DebitParticulars) Then
                        aADODB.AddChanges(BranchCode, i, Key, "DebitParticulars", tPSB.DebitParticulars, "Old DebitParticulars:" & tPSB.DebitParticulars, DebitParticulars, "New DebitParticulars:" & DebitParticulars, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If (tPSB.Remarks <> Remarks) Then
                        aADODB.AddChanges(BranchCode, i, Key, "Remarks", tPSB.Remarks, "Old Remarks:" & tPSB.Remarks, Remarks, "New Remarks:" & Remarks, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' ret is never set back to False after a difference. One differing field
                    ' anywhere in the list is enough for the method to return True.
                    If tPSB.Indicator <> Indicator Then
                        aADODB.AddChanges(BranchCode, i, Key, "Indicator", tPSB.Indicator, "Old Indicator:" & tPSB.Indicator, Indicator, "New Indicator:" & Indicator, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' The remittance branch is compared independently of BranchCode, so the two
                    ' can change separately and each gets its own entry.
                    If tPSB.RemBranchCode <> RemBranchCode Then
                        aADODB.AddChanges(BranchCode, i, Key, "RemBranchCode", tPSB.RemBranchCode, "Old RemBranchCode:" & tPSB.RemBranchCode, RemBranchCode, "New RemBranchCode:" & RemBranchCode, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If (tPSB.Favouring <> Favouring) Then
                        aADODB.AddChanges(BranchCode, i, Key, "Favouring", tPSB.Favouring, "Old Favouring:" & tPSB.Favouring, Favouring, "New Favouring:" & Favouring, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' As with the other date-like fields, both sides are compared as text and the
                    ' text is written back into this object's LastExecutedOn before logging.
                    If (tPSB.LastExecutedOn & "") <> (LastExecutedOn & "") Then
                        tPSB.LastExecutedOn = tPSB.LastExecutedOn & ""
                        LastExecutedOn = LastExecutedOn & ""
                        aADODB.AddChanges(BranchCode, i, Key, "LastExecutedOn", tPSB.LastExecutedOn, "Old LastExecutedOn:" & tPSB.LastExecutedOn, LastExecutedOn, "New LastExecutedOn:" & LastExecutedOn, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' The pattern and sub-pattern fields are compared separately, so a change to a
                    ' pattern alone does not log its sub-pattern.
                    If tPSB.DDCommPattern <> DDCommPattern Then
                        aADODB.AddChanges(BranchCode, i, Key, "DDCommPattern", tPSB.DDCommPattern, "Old DDCommPattern:" & tPSB.DDCommPattern, DDCommPattern, "New DDCommPattern:" & DDCommPattern, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.DDExchPattern <> DDExchPattern Then
                        aADODB.AddChanges(BranchCode, i, Key, "DDExchPattern", tPSB.DDExchPattern, "Old DDExchPattern:" & tPSB.DDExchPattern, DDExchPattern, "New DDExchPattern:" & DDExchPattern, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.SIChargesCode <> SIChargesCode Then
                        aADODB.AddChanges(BranchCode, i, Key, "SIChargesCode", tPSB.SIChargesCode, "Old SIChargesCode:" & tPSB.SIChargesCode, SIChargesCode, "New SIChargesCode:" & SIChargesCode, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.SIPostageCode <> SIPostageCode Then
                        aADODB.AddChanges(BranchCode, i, Key, "SIPostageCode", tPSB.SIPostageCode, "Old SIPostageCode:" & tPSB.SIPostageCode, SIPostageCode, "New SIPostageCode:" & SIPostageCode, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.SIChargesSubCode <> SIChargesSubCode Then
                        aADODB.AddChanges(BranchCode, i, Key, "SIChargesSubCode", tPSB.SIChargesSubCode, "Old SIChargesSubCode:" & tPSB.SIChargesSubCode, SIChargesSubCode, "New SIChargesSubCode:" & SIChargesSubCode, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.SIPostageSubCode <> SIPostageSubCode Then
                        aADODB.AddChanges(BranchCode, i, Key, "SIPostageSubCode", tPSB.SIPostageSubCode, "Old SIPostageSubCode:" & tPSB.SIPostageSubCode, SIPostageSubCode, "New SIPostageSubCode:" & SIPostageSubCode, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' A priority change is logged with the same fixed trailing arguments as every
                    ' other field.
                    If tPSB.SIPriority <> SIPriority Then
                        aADODB.AddChanges(BranchCode, i, Key, "SIPriority", tPSB.SIPriority, "Old SIPriority:" & tPSB.SIPriority, SIPriority, "New SIPriority:" & SIPriority, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.DDCommSubPattern <> DDCommSubPattern Then
                        aADODB.AddChanges(BranchCode, i, Key, "DDCommSubPattern", tPSB.DDCommSubPattern, "Old DDCommSubPattern:" & tPSB.DDCommSubPattern, DDCommSubPattern, "New DDCommSubPattern:" & DDCommSubPattern, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.DDExchSubPattern <> DDExchSubPattern Then
                        aADODB.AddChanges(BranchCode, i, Key, "DDExchSubPattern", tPSB.DDExchSubPattern, "Old DDExchSubPattern:" & tPSB.DDExchSubPattern, DDExchSubPattern, "New DDExchSubPattern:" & DDExchSubPattern, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' The voucher-info fields are compared as whole values; each one that differs
                    ' gets its own old and new entry.
                    If (tPSB.STCommissionVoucherInfo <> STCommissionVoucherInfo) Then
                        aADODB.AddChanges(BranchCode, i, Key, "STCommissionVoucherInfo", tPSB.STCommissionVoucherInfo, "Old STCommissionVoucherInfo:" & tPSB.STCommissionVoucherInfo, STCommissionVoucherInfo, "New STCommissionVoucherInfo:" & STCommissionVoucherInfo, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If (tPSB.STExchangeVoucherInfo <> STExchangeVoucherInfo) Then
                        aADODB.AddChanges(BranchCode, i, Key, "STExchangeVoucherInfo", tPSB.STExchangeVoucherInfo, "Old STExchangeVoucherInfo:" & tPSB.STExchangeVoucherInfo, STExchangeVoucherInfo, "New STExchangeVoucherInfo:" & STExchangeVoucherInfo, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If (tPSB.STPostageVoucherInfo <> STPostageVoucherInfo) Then
                        aADODB.AddChanges(BranchCode, i, Key, "STPostageVoucherInfo", tPSB.STPostageVoucherInfo, "Old STPostageVoucherInfo:" & tPSB.STPostageVoucherInfo, STPostageVoucherInfo, "New STPostageVoucherInfo:" & STPostageVoucherInfo, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If (tPSB.STSIChargesVoucherInfo <> STSIChargesVoucherInfo) Then
                        aADODB.AddChanges(BranchCode, i, Key, "STSIChargesVoucherInfo", tPSB.STSIChargesVoucherInfo, "Old STSIChargesVoucherInfo:" & tPSB.STSIChargesVoucherInfo, STSIChargesVoucherInfo, "New STSIChargesVoucherInfo:" & STSIChargesVoucherInfo, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    ' The SysCalc fields are compared separately from Commission, Exchange,
                    ' Postage and SIcharges. Changing both a charge and its matching SysCalc value
                    ' therefore gives two entries.
                    If tPSB.SysCalcCommission <> SysCalcCommission Then
                        aADODB.AddChanges(BranchCode, i, Key, "SysCalcCommission", tPSB.SysCalcCommission, "Old SysCalcCommission:" & tPSB.SysCalcCommission, SysCalcCommission, "New SysCalcCommission:" & SysCalcCommission, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.SysCalcExchange <> SysCalcExchange Then
                        aADODB.AddChanges(BranchCode, i, Key, "SysCalcExchange", tPSB.SysCalcExchange, "Old SysCalcExchange:" & tPSB.SysCalcExchange, SysCalcExchange, "New SysCalcExchange:" & SysCalcExchange, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.SysCalcPostage <> SysCalcPostage Then
                        aADODB.AddChanges(BranchCode, i, Key, "SysCalcPostage", tPSB.SysCalcPostage, "Old SysCalcPostage:" & tPSB.SysCalcPostage, SysCalcPostage, "New SysCalcPostage:" & SysCalcPostage, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.SysCalcSICharges <> SysCalcSICharges Then
                        aADODB.AddChanges(BranchCode, i, Key, "SysCalcSICharges", tPSB.SysCalcSICharges, "Old SysCalcSICharges:" & tPSB.SysCalcSICharges, SysCalcSICharges, "New SysCalcSICharges:" & SysCalcSICharges, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.CrossMarking <> CrossMarking Then
                        aADODB.AddChanges(BranchCode, i, Key, "CrossMarking", tPSB.CrossMarking, "Old CrossMarking:" & tPSB.CrossMarking, CrossMarking, "New CrossMarking:" & CrossMarking, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If
                    ' The constituent-bank flag and the bank and branch codes that follow are each
                    ' logged separately when they differ.
                    If tPSB.IsForConstituentBank <> IsForConstituentBank Then
                        aADODB.AddChanges(BranchCode, i, Key, "IsForConstituentBank", tPSB.IsForConstituentBank, "Old IsForConstituentBank:" & tPSB.IsForConstituentBank, IsForConstituentBank, "New IsForConstituentBank:" & IsForConstituentBank, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.RemConstituentBankCode <> RemConstituentBankCode Then
                        aADODB.AddChanges(BranchCode, i, Key, "RemConstituentBankCode", tPSB.RemConstituentBankCode, "Old RemConstituentBankCode:" & tPSB.RemConstituentBankCode, RemConstituentBankCode, "New RemConstituentBankCode:" & RemConstituentBankCode, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                    If tPSB.RemConstituentBranchCode <> RemConstituentBranchCode Then
                        aADODB.AddChanges(BranchCode, i, Key, "RemConstituentBranchCode", tPSB.RemConstituentBranchCode, "Old RemConstituentBranchCode:" & tPSB.RemConstituentBranchCode, RemConstituentBranchCode, "New RemConstituentBranchCode:" & RemConstituentBranchCode, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If
                    If tPSB.CreationCharges <> CreationCharges Then
                        aADODB.AddChanges(BranchCode, i, Key, "CreationCharges", tPSB.CreationCharges, "Old CreationCharges:" & tPSB.CreationCharges, CreationCharges, "New CreationCharges:" & CreationCharges, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If
                    ' This is the last comparison. The order of the blocks is the order in which
                    ' entries are passed to AddChanges for a batch.
                    If tPSB.ECSRefAuto <> ECSRefAuto Then
                        aADODB.AddChanges(BranchCode, i, Key, "ECSRefAuto", tPSB.ECSRefAuto, "Old ECSRefAuto :" & tPSB.ECSRefAuto, ECSRefAuto, "New ECSRefAuto:" & ECSRefAuto, Code, 0, NN, tPSB.Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0D, Nothing, Nothing)
                        ret = True
                    End If

                End With

            Else
                ' Leaves with ret still False. The Finally block still runs and releases both
                ' references.
                Exit Function
            End If

        Catch ex As Exception
            ' Failures from GetRecord, FetchWorkingDate, NextNumber or any AddChanges call are all
            ' wrapped here. Nothing in this method removes entries already added before the
            ' failure.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            ' The references are cleared after success, after the early exit and after an
            ' exception alike.
            aRNO = Nothing
            aADODB = Nothing
        End Try

        ' Reached only when the saved row was found. It gives True if any block logged an entry,
        ' otherwise False.
        Return ret

    End Function

End Class
