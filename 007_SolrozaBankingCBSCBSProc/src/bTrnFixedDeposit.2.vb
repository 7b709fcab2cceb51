' Copies the single transaction row held in rsMain into this fixed-deposit transaction's
' properties and backing fields, replacing each database null with 0, an empty string or False
' depending on the column. Dates go through GetDateFromDB instead of the null check. The option
' type is read first and then decides whether two distribution strings are also loaded. Any
' failure while reading or converting a column is rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class bTrnFixedDeposit
    Inherits BusinessCommon

#Region "Methods"
    ''' <summary>
    ''' Reads only Rows(0), so rsMain must already hold at least one row with every named column.
    ''' With no rows, or a missing column, the indexer throws and the Catch below handles it. With
    ''' Option Strict Off, each Object returned by IIf is converted to the target member's type at
    ''' run time. A stored value that cannot be converted raises an exception here as well.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' IIf evaluates both branches before choosing, so the column is always read. The null
            ' test only decides which value is assigned. For example, a DBNull BranchCode yields
            ' 0, while 12 yields 12.
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode")) 'Not Needed for FD Entry
            ' Date columns skip the IIf null test, so null handling for these dates rests entirely
            ' on GetDateFromDB.
            TrnDate = GetDateFromDB(rsMain.Rows(0)("TrnDate"))
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            DepositNumber = IIf(IsDBNull(rsMain.Rows(0)("DepositNumber")), 0, rsMain.Rows(0)("DepositNumber"))
            OptionType = IIf(IsDBNull(rsMain.Rows(0)("OptionType")), 0, rsMain.Rows(0)("OptionType"))
            ExcessPeriodMonths = IIf(IsDBNull(rsMain.Rows(0)("ExcessPeriodMonths")), 0, rsMain.Rows(0)("ExcessPeriodMonths"))
            ExcessPeriodDays = IIf(IsDBNull(rsMain.Rows(0)("ExcessPeriodDays")), 0, rsMain.Rows(0)("ExcessPeriodDays"))
            InterestRate = IIf(IsDBNull(rsMain.Rows(0)("InterestRate")), 0, rsMain.Rows(0)("InterestRate"))
            TDSAmount = IIf(IsDBNull(rsMain.Rows(0)("TDSAmount")), 0, rsMain.Rows(0)("TDSAmount"))
            NetPayable = IIf(IsDBNull(rsMain.Rows(0)("NetPayable")), 0, rsMain.Rows(0)("NetPayable"))
            ' From here on, several members named mvar... are written as fields directly rather
            ' than through a property. Any setter logic that a matching property may have does not
            ' run during the load.
            mvarRemainingAmountPayReceive = IIf(IsDBNull(rsMain.Rows(0)("RemainingAmountPayReceive")), 0, rsMain.Rows(0)("RemainingAmountPayReceive"))
            mvarRemainingAmountMode = IIf(IsDBNull(rsMain.Rows(0)("RemainingAmountMode")), 0, rsMain.Rows(0)("RemainingAmountMode"))
            RemainingAmount = IIf(IsDBNull(rsMain.Rows(0)("RemainingAmount")), 0, rsMain.Rows(0)("RemainingAmount"))
            ' String columns such as TokenID, Particulars and NewReceiptNumber default to an empty
            ' string on null, not to 0.
            TokenID = IIf(IsDBNull(rsMain.Rows(0)("TokenID")), "", rsMain.Rows(0)("TokenID")) 'Not Needed here
            RemainingAmountAcno = IIf(IsDBNull(rsMain.Rows(0)("RemainingAmountAcno")), 0, rsMain.Rows(0)("RemainingAmountAcno"))
            ChequeNumber = IIf(IsDBNull(rsMain.Rows(0)("ChequeNumber")), 0, rsMain.Rows(0)("ChequeNumber"))
            Particulars = IIf(IsDBNull(rsMain.Rows(0)("Particulars")), "", rsMain.Rows(0)("Particulars"))
            NewPeriodMonths = IIf(IsDBNull(rsMain.Rows(0)("NewPeriodMonths")), 0, rsMain.Rows(0)("NewPeriodMonths"))
            NewPeriodDays = IIf(IsDBNull(rsMain.Rows(0)("NewPeriodDays")), 0, rsMain.Rows(0)("NewPeriodDays"))
            Scheme = IIf(IsDBNull(rsMain.Rows(0)("Scheme")), 0, rsMain.Rows(0)("Scheme"))
            RatePattern = IIf(IsDBNull(rsMain.Rows(0)("RatePattern")), 0, rsMain.Rows(0)("RatePattern"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
            RenewalAmount = IIf(IsDBNull(rsMain.Rows(0)("RenewalAmount")), 0, rsMain.Rows(0)("RenewalAmount"))
            ExtMaturityAmount = IIf(IsDBNull(rsMain.Rows(0)("ExtMaturityAmount")), 0, rsMain.Rows(0)("ExtMaturityAmount"))
            ExtMaturityDate = GetDateFromDB(rsMain.Rows(0)("ExtMaturityDate")) 'not needed here
            ExtFDRate = IIf(IsDBNull(rsMain.Rows(0)("ExtFDRate")), 0, rsMain.Rows(0)("ExtFDRate")) 'Not needed here
            ExtensionSupervisor = IIf(IsDBNull(rsMain.Rows(0)("ExtensionSupervisor")), 0, rsMain.Rows(0)("ExtensionSupervisor")) 'not needed here
            ExtensionOperator = IIf(IsDBNull(rsMain.Rows(0)("ExtensionOperator")), 0, rsMain.Rows(0)("ExtensionOperator")) 'Not needed here
            ExtensionAuthorised = IIf(IsDBNull(rsMain.Rows(0)("ExtensionAuthorised")), 0, rsMain.Rows(0)("ExtensionAuthorised")) 'not needed here
            ExtensionNode = IIf(IsDBNull(rsMain.Rows(0)("ExtensionNode")), 0, rsMain.Rows(0)("ExtensionNode")) 'Not Needed Here
            ConvMaturityAmount = IIf(IsDBNull(rsMain.Rows(0)("ConvMaturityAmount")), 0, rsMain.Rows(0)("ConvMaturityAmount"))
            ConvSupervisor = IIf(IsDBNull(rsMain.Rows(0)("ConvSupervisor")), 0, rsMain.Rows(0)("ConvSupervisor"))
            ConvOperator = IIf(IsDBNull(rsMain.Rows(0)("ConvOperator")), 0, rsMain.Rows(0)("ConvOperator"))
            ConvAuthorised = IIf(IsDBNull(rsMain.Rows(0)("ConvAuthorised")), 0, rsMain.Rows(0)("ConvAuthorised"))
            ConvNode = IIf(IsDBNull(rsMain.Rows(0)("ConvNode")), 0, rsMain.Rows(0)("ConvNode"))
            AutoRenewal = IIf(IsDBNull(rsMain.Rows(0)("AutoRenewal")), 0, rsMain.Rows(0)("AutoRenewal"))
            IntPaymentAcNo = IIf(IsDBNull(rsMain.Rows(0)("IntPaymentAcNo")), 0, rsMain.Rows(0)("IntPaymentAcNo"))
            ConvToAcNo = IIf(IsDBNull(rsMain.Rows(0)("ConvToAcNo")), 0, rsMain.Rows(0)("ConvToAcNo"))
            NoOfRenewal = IIf(IsDBNull(rsMain.Rows(0)("NoOfRenewal")), 0, rsMain.Rows(0)("NoOfRenewal"))
            TotalRenewal = IIf(IsDBNull(rsMain.Rows(0)("TotalRenewal")), 0, rsMain.Rows(0)("TotalRenewal"))
            ToDepositNo = IIf(IsDBNull(rsMain.Rows(0)("ToDepositNo")), 0, rsMain.Rows(0)("ToDepositNo"))
            EffDate = GetDateFromDB(rsMain.Rows(0)("EffDate"))
            TrnAmount = IIf(IsDBNull(rsMain.Rows(0)("TrnAmount")), 0, rsMain.Rows(0)("TrnAmount"))
            RejectCode = IIf(IsDBNull(rsMain.Rows(0)("RejectCode")), 0, rsMain.Rows(0)("RejectCode"))
            NewInterestFrequency = IIf(IsDBNull(rsMain.Rows(0)("NewInterestFrequency")), 0, rsMain.Rows(0)("NewInterestFrequency"))
            IsFwdChqIssued = IIf(IsDBNull(rsMain.Rows(0)("IsFwdChqIssued")), 0, rsMain.Rows(0)("IsFwdChqIssued"))
            NewReceiptNumber = IIf(IsDBNull(rsMain.Rows(0)("NewReceiptNumber")), "", rsMain.Rows(0)("NewReceiptNumber"))
            mvarRenewalMode = IIf(IsDBNull(rsMain.Rows(0)("RenewalMode")), 0, rsMain.Rows(0)("RenewalMode"))
            MaturityAcNo = IIf(IsDBNull(rsMain.Rows(0)("MaturityAcNo")), 0, rsMain.Rows(0)("MaturityAcNo"))
            TDSAcNo = IIf(IsDBNull(rsMain.Rows(0)("TDSAcNo")), 0, rsMain.Rows(0)("TDSAcNo"))
            CrIntAcNo = IIf(IsDBNull(rsMain.Rows(0)("CrIntAcNo")), 0, rsMain.Rows(0)("CrIntAcNo"))
            AuthorisationNode = IIf(IsDBNull(rsMain.Rows(0)("AuthorisationNode")), 0, rsMain.Rows(0)("AuthorisationNode"))
            ' Flag columns like RenewToOtherScheme and NewAcGenerate default to False on null.
            ' Other flag-like columns, such as AutoRenewal and IsFwdChqIssued, default to 0.
            RenewToOtherScheme = IIf(IsDBNull(rsMain.Rows(0)("RenewToOtherScheme")), False, rsMain.Rows(0)("RenewToOtherScheme"))
            RenewAcNo = IIf(IsDBNull(rsMain.Rows(0)("RenewAcNo")), 0, rsMain.Rows(0)("RenewAcNo"))
            RenewDepNo = IIf(IsDBNull(rsMain.Rows(0)("RenewDepNo")), 0, rsMain.Rows(0)("RenewDepNo"))
            NewAcGenerate = IIf(IsDBNull(rsMain.Rows(0)("NewAcGenerate")), False, rsMain.Rows(0)("NewAcGenerate"))
            DailyAuto = IIf(IsDBNull(rsMain.Rows(0)("DailyAuto")), 0, rsMain.Rows(0)("DailyAuto"))
            ' This test depends on OptionType having been assigned above. For any other option
            ' type, TDIntDistributionStr and TDMatDistributionStr are left holding whatever they
            ' had before this call.
            If OptionType = EnumClass.TrnFDOptionEnum.Distribution Then
                ' For a distribution, the Particulars column is reused as the interest
                ' distribution text. Both Particulars and TDIntDistributionStr then hold the same
                ' string.
                TDIntDistributionStr = IIf(IsDBNull(rsMain.Rows(0)("Particulars")), "", rsMain.Rows(0)("Particulars"))
                ' The maturity distribution text is kept in the DepDtChangeReason column, which is
                ' read only in the distribution case.
                TDMatDistributionStr = IIf(IsDBNull(rsMain.Rows(0)("DepDtChangeReason")), "", rsMain.Rows(0)("DepDtChangeReason"))
            End If
            ' These columns are loaded for every option type, after the distribution branch. A
            ' null ApplyToAllDeposits or DiffRate becomes 0.
            mvarApplyToAllDeposits = IIf(IsDBNull(rsMain.Rows(0)("ApplyToAllDeposits")), 0, rsMain.Rows(0)("ApplyToAllDeposits"))
            mvarDiffRate = IIf(IsDBNull(rsMain.Rows(0)("DiffRate")), 0, rsMain.Rows(0)("DiffRate"))
            CashierAuto = IIf(IsDBNull(rsMain.Rows(0)("CashierAuto")), 0, rsMain.Rows(0)("CashierAuto"))
            ' The column name InsterstSlabs must match the stored column exactly. A null value
            ' becomes an empty slab string.
            mvarInsterstSlabs = IIf(IsDBNull(rsMain.Rows(0)("InsterstSlabs")), "", rsMain.Rows(0)("InsterstSlabs"))
        Catch ex As Exception
            ' Rethrows through LANVOVEXError with the method and module name, so callers never see the
            ' raw exception.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

#End Region


End Class
