' Loads a single letter-of-credit record from the first row of the shared table rsMain into this
' class's properties. A null column becomes 0 or an empty string, and a column that is not a valid
' date becomes an empty string or DBNull. Columns that every module has are read first; then
' pModuleId picks the one extra block of amendment, cancellation or retirement columns. rsMain
' must already hold at least one row with every column named here before FillProperties is called,
' and any failure is rethrown through LANVOVEXError.
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Partial Public Class bLCMaster : Inherits BusinessCommon
    ''' <summary>
    ''' Needs rsMain to hold at least one row; with an empty table, Rows(0) throws and the catch
    ''' rethrows it. A column name that is missing from the table also throws, because DataRow.Item
    ''' raises ArgumentException for an unknown name, so the query must return every column read
    ''' here for the given module.
    ''' </summary>
    Private Sub FillProperties(ByVal pModuleId As EnumClass.LC_Module_Type)
        Try
            ' Only row 0 is read; any further rows in rsMain are ignored.
            With rsMain
                ' IIf always evaluates both branches, which is harmless here because reading a
                ' DBNull cell does not throw. The result is an Object converted on assignment, so
                ' a DBNull LimitType gives 0 and a stored 2 gives 2.
                LimitType = IIf(IsDBNull(.Rows(0).Item("LimitType")), 0, .Rows(0).Item("LimitType"))
                FreezAuto = IIf(IsDBNull(.Rows(0).Item("FreezAuto")), 0, .Rows(0).Item("FreezAuto"))
                LimitAc = IIf(IsDBNull(.Rows(0).Item("LimitAc")), 0, .Rows(0).Item("LimitAc"))
                LIMITNO = IIf(IsDBNull(.Rows(0).Item("LIMITNO")), 0, .Rows(0).Item("LIMITNO"))
                AVAILABLELIMIT = IIf(IsDBNull(.Rows(0).Item("AVAILABLELIMIT")), 0, .Rows(0).Item("AVAILABLELIMIT"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                LCNo = IIf(IsDBNull(.Rows(0).Item("LCNo")), 0, .Rows(0).Item("LCNo"))
                ' Date columns are tested with IsDate, not IsDBNull, so both DBNull and any value
                ' that is not a date give "". For example, a null LCDate makes IsDate return False
                ' and the property becomes "".
                LCDate = IIf(Not IsDate(.Rows(0).Item("LCDate")), "", .Rows(0).Item("LCDate"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                ' The property AcName takes the AccountName column; property and column names
                ' differ here.
                AcName = IIf(IsDBNull(.Rows(0).Item("AccountName")), "", .Rows(0).Item("AccountName"))
                CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                Balance = IIf(IsDBNull(.Rows(0).Item("Balance")), 0, .Rows(0).Item("Balance"))
                ReferenceNo = IIf(IsDBNull(.Rows(0).Item("ReferenceNo")), "", .Rows(0).Item("ReferenceNo"))
                TenorType = IIf(IsDBNull(.Rows(0).Item("TenorType")), 0, .Rows(0).Item("TenorType"))
                TenorDays = IIf(IsDBNull(.Rows(0).Item("TenorDays")), 0, .Rows(0).Item("TenorDays"))
                UsanceFrom = IIf(IsDBNull(.Rows(0).Item("UsanceFrom")), "", .Rows(0).Item("UsanceFrom"))
                Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                Tolerance = IIf(IsDBNull(.Rows(0).Item("Tolerance")), 0, .Rows(0).Item("Tolerance"))
                LastShipmentDate = IIf(Not IsDate(.Rows(0).Item("LastShipmentDate")), "", .Rows(0).Item("LastShipmentDate"))
                LCExpiryDate = IIf(Not IsDate(.Rows(0).Item("LCExpiryDate")), "", .Rows(0).Item("LCExpiryDate"))
                PlaceofExpiry = IIf(IsDBNull(.Rows(0).Item("PlaceofExpiry")), "", .Rows(0).Item("PlaceofExpiry"))
                LcStatus = IIf(IsDBNull(.Rows(0).Item("LcStatus")), 0, .Rows(0).Item("LcStatus"))
                CommitmentCharge = IIf(IsDBNull(.Rows(0).Item("CommitmentCharge")), 0, .Rows(0).Item("CommitmentCharge"))
                MarginPer = IIf(IsDBNull(.Rows(0).Item("MarginPer")), 0, .Rows(0).Item("MarginPer"))
                OtherCharges = IIf(IsDBNull(.Rows(0).Item("OtherCharges")), 0, .Rows(0).Item("OtherCharges"))
                CommissionPer = IIf(IsDBNull(.Rows(0).Item("CommissionPer")), 0, .Rows(0).Item("CommissionPer"))
                ServiceTax = IIf(IsDBNull(.Rows(0).Item("ServiceTax")), 0, .Rows(0).Item("ServiceTax"))
                InsuranceCompany = IIf(IsDBNull(.Rows(0).Item("InsuranceCompany")), "", .Rows(0).Item("InsuranceCompany"))
                PolicyNo = IIf(IsDBNull(.Rows(0).Item("PolicyNo")), "", .Rows(0).Item("PolicyNo"))
                InsuranceAmount = IIf(IsDBNull(.Rows(0).Item("InsuranceAmount")), 0, .Rows(0).Item("InsuranceAmount"))
                InsuranceExpDate = IIf(Not IsDate(.Rows(0).Item("InsuranceExpDate")), "", .Rows(0).Item("InsuranceExpDate"))
                LcTerms = IIf(IsDBNull(.Rows(0).Item("LcTerms")), "", .Rows(0).Item("LcTerms"))
                BeneficiaryName = IIf(IsDBNull(.Rows(0).Item("BeneficiaryName")), "", .Rows(0).Item("BeneficiaryName"))
                BeneficiaryAddress = IIf(IsDBNull(.Rows(0).Item("BeneficiaryAddress")), "", .Rows(0).Item("BeneficiaryAddress"))
                CommodityName = IIf(IsDBNull(.Rows(0).Item("CommodityName")), "", .Rows(0).Item("CommodityName"))
                PartShipment = IIf(IsDBNull(.Rows(0).Item("PartShipment")), 0, .Rows(0).Item("PartShipment"))
                TranShipment = IIf(IsDBNull(.Rows(0).Item("TranShipment")), 0, .Rows(0).Item("TranShipment"))
                DockShipment = IIf(IsDBNull(.Rows(0).Item("DockShipment")), 0, .Rows(0).Item("DockShipment"))
                TransportMode = IIf(IsDBNull(.Rows(0).Item("TransportMode")), "", .Rows(0).Item("TransportMode"))
                ' ShipmentFrom and ShipmentTo use the date test, so a non-date value stored there
                ' is blanked just as a null would be.
                ShipmentFrom = IIf(Not IsDate(.Rows(0).Item("ShipmentFrom")), "", .Rows(0).Item("ShipmentFrom"))
                ShipmentTo = IIf(Not IsDate(.Rows(0).Item("ShipmentTo")), "", .Rows(0).Item("ShipmentTo"))
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                GoodDescription = IIf(IsDBNull(.Rows(0).Item("GoodDescription")), "", .Rows(0).Item("GoodDescription"))
                DocumentRequired = IIf(IsDBNull(.Rows(0).Item("DocumentRequired")), "", .Rows(0).Item("DocumentRequired"))
                AdditionalCondition = IIf(IsDBNull(.Rows(0).Item("AdditionalCondition")), "", .Rows(0).Item("AdditionalCondition"))
                InstructionToBank = IIf(IsDBNull(.Rows(0).Item("InstructionToBank")), "", .Rows(0).Item("InstructionToBank"))
                ChargesDetailsInstruction = IIf(IsDBNull(.Rows(0).Item("ChargesDetailsInstruction")), "", .Rows(0).Item("ChargesDetailsInstruction"))
                SenderToReceiverInformation = IIf(IsDBNull(.Rows(0).Item("SenderToReceiverInformation")), "", .Rows(0).Item("SenderToReceiverInformation"))
                ' RemAmount and CanAmount are read for every module, not only inside the
                ' cancellation branch.
                RemAmount = IIf(IsDBNull(.Rows(0).Item("RemAmount")), 0, .Rows(0).Item("RemAmount"))
                CanAmount = IIf(IsDBNull(.Rows(0).Item("CanAmount")), 0, .Rows(0).Item("CanAmount"))
                ' RetireDate is assigned again with the identical expression in the Retirement
                ' branch below, so its value is the same either way.
                RetireDate = IIf(Not IsDate(.Rows(0).Item("RetireDate")), "", .Rows(0).Item("RetireDate"))
                ' Entry_Operator is filled from the column named Operator.
                Entry_Operator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                ' Entry timestamps fall back to DBNull.Value instead of "", so the property can
                ' carry a database null back into a later write.
                EntryDate = IIf(Not IsDate(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
                ' Status is set to 0 whatever the row holds.
                Status = 0
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
                ApplicableRules = IIf(IsDBNull(.Rows(0).Item("ApplicableRules")), "", .Rows(0).Item("ApplicableRules"))
                ApplName = IIf(IsDBNull(.Rows(0).Item("ApplName")), "", .Rows(0).Item("ApplName"))
                ApplAddress = IIf(IsDBNull(.Rows(0).Item("ApplAddress")), "", .Rows(0).Item("ApplAddress"))
                ApplBank = IIf(IsDBNull(.Rows(0).Item("ApplBank")), "", .Rows(0).Item("ApplBank"))
                ReimbursingBank = IIf(IsDBNull(.Rows(0).Item("ReimbursingBank")), "", .Rows(0).Item("ReimbursingBank"))
                AvailableBy = IIf(IsDBNull(.Rows(0).Item("AvailableBy")), "", .Rows(0).Item("AvailableBy"))
                ConfirmationInstruction = IIf(IsDBNull(.Rows(0).Item("ConfirmationInstruction")), "", .Rows(0).Item("ConfirmationInstruction"))
                CommChargeCode = IIf(IsDBNull(.Rows(0).Item("CommChargeCode")), "", .Rows(0).Item("CommChargeCode"))
                CommChargesNo = IIf(IsDBNull(.Rows(0).Item("CommChargesNo")), 0, .Rows(0).Item("CommChargesNo"))
                DepositNo = IIf(IsDBNull(.Rows(0).Item("DepositNo")), 0, .Rows(0).Item("DepositNo"))
                FDAcno = IIf(IsDBNull(.Rows(0).Item("FDAcno")), 0, .Rows(0).Item("FDAcno"))
                ' The three bill dates are converted by GetDateFromDB instead of the inline IIf
                ' pattern, so their null and invalid-date handling is whatever that helper does.
                BillLandingDate = GetDateFromDB(.Rows(0).Item("BillLandingDate"))
                BillLandingPeriod = IIf(IsDBNull(.Rows(0).Item("BillLandingPeriod")), 0, .Rows(0).Item("BillLandingPeriod"))
                BillLandingDueDate = GetDateFromDB(.Rows(0).Item("BillLandingDueDate"))
                DocumentRecDate = GetDateFromDB(.Rows(0).Item("DocumentRecDate"))
                ' Only the branch that matches pModuleId reads its columns. The properties of the
                ' other modules keep whatever values they held before the call, and a module type
                ' other than these three reads no extra columns.
                If pModuleId = EnumClass.LC_Module_Type.Amendment Then
                    ' The amendment block needs DiffAmount, AmdRemarks, AmdDate, AmdCharges,
                    ' AmdOperator and AmdEntryDate in the row. Without them the missing-column
                    ' exception ends the fill part way, after the common properties are already
                    ' set.
                    DiffAmount = IIf(IsDBNull(.Rows(0).Item("DiffAmount")), 0, .Rows(0).Item("DiffAmount"))
                    AmdRemarks = IIf(IsDBNull(.Rows(0).Item("AmdRemarks")), "", .Rows(0).Item("AmdRemarks"))
                    AmdDate = IIf(Not IsDate(.Rows(0).Item("AmdDate")), "", .Rows(0).Item("AmdDate"))
                    AmdCharges = IIf(IsDBNull(.Rows(0).Item("AmdCharges")), 0, .Rows(0).Item("AmdCharges"))
                    AmdOperator = IIf(IsDBNull(.Rows(0).Item("AmdOperator")), 0, .Rows(0).Item("AmdOperator"))
                    ' AmdEntryDate follows the EntryDate rule: a non-date value gives DBNull, not
                    ' an empty string.
                    AmdEntryDate = IIf(Not IsDate(.Rows(0).Item("AmdEntryDate")), DBNull.Value, .Rows(0).Item("AmdEntryDate"))
                ElseIf pModuleId = EnumClass.LC_Module_Type.Cancellation Then
                    ' The cancellation block reads CanRemarks, CanDate, CanCharges, CanOperator
                    ' and CanEntryDate, using the same null and date rules as the common fields.
                    CanRemarks = IIf(IsDBNull(.Rows(0).Item("CanRemarks")), "", .Rows(0).Item("CanRemarks"))
                    CanDate = IIf(Not IsDate(.Rows(0).Item("CanDate")), "", .Rows(0).Item("CanDate"))
                    CanCharges = IIf(IsDBNull(.Rows(0).Item("CanCharges")), 0, .Rows(0).Item("CanCharges"))
                    CanOperator = IIf(IsDBNull(.Rows(0).Item("CanOperator")), 0, .Rows(0).Item("CanOperator"))
                    ' A missing cancellation entry timestamp stays DBNull.
                    CanEntryDate = IIf(Not IsDate(.Rows(0).Item("CanEntryDate")), DBNull.Value, .Rows(0).Item("CanEntryDate"))
                ElseIf pModuleId = EnumClass.LC_Module_Type.Retirement Then
                    ' Retirement is the only branch that also reads an authorisation flag,
                    ' RetireAuthorised, which becomes 0 when null.
                    RetireRemarks = IIf(IsDBNull(.Rows(0).Item("RetireRemarks")), "", .Rows(0).Item("RetireRemarks"))
                    RetireDate = IIf(Not IsDate(.Rows(0).Item("RetireDate")), "", .Rows(0).Item("RetireDate"))
                    RetireOperator = IIf(IsDBNull(.Rows(0).Item("RetireOperator")), 0, .Rows(0).Item("RetireOperator"))
                    ' A missing retirement entry timestamp stays DBNull, as with the other entry
                    ' timestamps.
                    RetireEntryDate = IIf(Not IsDate(.Rows(0).Item("RetireEntryDate")), DBNull.Value, .Rows(0).Item("RetireEntryDate"))
                    RetireAuthorised = IIf(IsDBNull(.Rows(0).Item("RetireAuthorised")), 0, .Rows(0).Item("RetireAuthorised"))
                End If
                ' ModuleId comes from the row itself after the branch, so it can differ from the
                ' pModuleId argument that chose which columns were read.
                ModuleId = IIf(IsDBNull(.Rows(0).Item("ModuleId")), 0, .Rows(0).Item("ModuleId"))
            End With
        Catch ex As Exception
            ' Any failure, such as an empty table, a missing column or a failed conversion, is
            ' wrapped with the method name and gModuleName and thrown. Properties assigned before
            ' the failure keep their new values.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
End Class
