' Moves one cashier transaction between the first row of rsMain and the class's properties, in
' both directions. FillProperties reads the row into the properties and turns nulls into 0 or an
' empty string. FillRs writes the properties back and turns most zero or empty values into DBNull.
' Both need rsMain to hold at least one row, and both test the same ToCashierNo condition, so CrDr
' and OrgOptionId must be set before either is called. Any failure is rethrown through
' LANVOVEXError, tagged with the method name and gModuleName.
Imports iCBSData.Data
Imports iCBSData.Data.DataUtility
Imports Solroza.Banking.CBS.Enums

Partial Public Class bCashierTransactions
    Inherits BusinessCommon
    Implements IDisposable

#Region "Property Assignment/Retreival Procedures ..."
    ''' <summary>
    ''' Loads every field from rsMain.Rows(0). A missing first row makes the indexer throw, and that
    ''' error is rethrown as a LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()

        Try

            With rsMain
                ' IIf evaluates both branches, so each column named below must exist in rsMain
                ' even when its value is null. A misspelt or dropped column fails here, not only
                ' when it holds data.
                Auto = IIf(IsDBNull(.Rows(0)("Auto")) = True, 0, .Rows(0)("Auto"))
                ' TrnDate is the only field that keeps DBNull instead of a default, so callers
                ' must allow a null date.
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")) = True, DBNull.Value, .Rows(0)("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")) = True, 0, .Rows(0)("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0)("Acno")) = True, 0, .Rows(0)("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0)("DepositNumber")) = True, 0, .Rows(0)("DepositNumber"))
                Amount = IIf(IsDBNull(.Rows(0)("Amount")) = True, 0, .Rows(0)("Amount"))
                CashierNumber = IIf(IsDBNull(.Rows(0)("CashierNumber")) = True, 0, .Rows(0)("CashierNumber"))
                ScrollID = IIf(IsDBNull(.Rows(0)("ScrollId")) = True, 0, .Rows(0)("ScrollId"))
                CashierID = IIf(IsDBNull(.Rows(0)("CashierID")) = True, 0, .Rows(0)("CashierID"))
                ' TokenID defaults to an empty string rather than 0. FillRs treats both an empty
                ' string and a Val of 0 as no token.
                TokenID = IIf(IsDBNull(.Rows(0)("TokenID")) = True, "", .Rows(0)("TokenID"))
                C10000 = IIf(IsDBNull(.Rows(0)("C10000")) = True, 0, .Rows(0)("C10000"))
                C5000 = IIf(IsDBNull(.Rows(0)("C5000")) = True, 0, .Rows(0)("C5000"))
                C2000 = IIf(IsDBNull(.Rows(0)("C2000")) = True, 0, .Rows(0)("C2000"))
                C1000 = IIf(IsDBNull(.Rows(0)("C1000")) = True, 0, .Rows(0)("C1000"))
                C500 = IIf(IsDBNull(.Rows(0)("C500")) = True, 0, .Rows(0)("C500"))
                C200 = IIf(IsDBNull(.Rows(0)("C200")) = True, 0, .Rows(0)("C200"))
                C100 = IIf(IsDBNull(.Rows(0)("C100")) = True, 0, .Rows(0)("C100"))
                C50 = IIf(IsDBNull(.Rows(0)("C50")) = True, 0, .Rows(0)("C50"))
                C25 = IIf(IsDBNull(.Rows(0)("C25")) = True, 0, .Rows(0)("C25"))
                C20 = IIf(IsDBNull(.Rows(0)("C20")) = True, 0, .Rows(0)("C20"))
                C10 = IIf(IsDBNull(.Rows(0)("C10")) = True, 0, .Rows(0)("C10"))
                C5 = IIf(IsDBNull(.Rows(0)("C5")) = True, 0, .Rows(0)("C5"))
                C2 = IIf(IsDBNull(.Rows(0)("C2")) = True, 0, .Rows(0)("C2"))
                C1 = IIf(IsDBNull(.Rows(0)("C1")) = True, 0, .Rows(0)("C1"))
                Coins = IIf(IsDBNull(.Rows(0)("Coins")) = True, 0, .Rows(0)("Coins"))
                C250 = IIf(IsDBNull(.Rows(0)("C250")) = True, 0, .Rows(0)("C250"))
                Coin1 = IIf(IsDBNull(.Rows(0)("Coin1")) = True, 0, .Rows(0)("Coin1"))
                Coin2 = IIf(IsDBNull(.Rows(0)("Coin2")) = True, 0, .Rows(0)("Coin2"))
                Coin5 = IIf(IsDBNull(.Rows(0)("Coin5")) = True, 0, .Rows(0)("Coin5"))
                Coin10 = IIf(IsDBNull(.Rows(0)("Coin10")) = True, 0, .Rows(0)("Coin10"))
                OptionId = IIf(IsDBNull(.Rows(0)("OptionId")) = True, 0, .Rows(0)("OptionId"))
                DailyAuto = IIf(IsDBNull(.Rows(0)("DailyAuto")) = True, 0, .Rows(0)("DailyAuto"))
                Status = IIf(IsDBNull(.Rows(0)("Status")) = True, 0, .Rows(0)("Status"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")) = True, 0, .Rows(0)("Authorised"))
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")) = True, 0, .Rows(0)("EntryNode"))
                ' The outer And does not short-circuit, so getBankNature runs even when OptionId
                ' is not 13. The inner Not is true when the bank nature is one of the four listed
                ' kinds or TellerToTellerAckReq() is true. Example: OptionId 13, CrDr 1,
                ' OrgOptionId 12 on a CoOperativeBank gives true, so ToCashierNo becomes 0.
                If (OptionId = 13 And CrDr = 1) And Not (getBankNature() <> BankNatureEnum.SBBank AndAlso getBankNature() <> BankNatureEnum.enmBankNature_BranchBanking AndAlso getBankNature() <> BankNatureEnum.CoOperativeBank AndAlso getBankNature() <> BankNatureEnum.CBIBankGroup AndAlso TellerToTellerAckReq() = False) And OrgOptionId = 12 Then
                    'These will be auto acknowledged upon wininit/wincloseDay, will be like a regular cashbook entry
                    ToCashierNo = 0
                Else
                    ' In every other case the stored receiving cashier is kept, and null becomes
                    ' 0.
                    ToCashierNo = IIf(IsDBNull(.Rows(0)("ToCashierNo")) = True, 0, .Rows(0)("ToCashierNo"))
                End If
                RecdByCashier = IIf(IsDBNull(.Rows(0)("RecdByCashier")) = True, 0, .Rows(0)("RecdByCashier"))
                ' The currency, reversal and cash-handling fields are set through their backing
                ' variables, so no property setter logic runs for them.
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")) = True, "", .Rows(0)("CurrencyCode"))
                mvarCurrencyRate = IIf(IsDBNull(.Rows(0)("CurrencyRate")) = True, 0, .Rows(0)("CurrencyRate"))
                mvarCurrencyAmount = IIf(IsDBNull(.Rows(0)("CurrencyAmount")) = True, 0, .Rows(0)("CurrencyAmount"))
                mvarC99 = IIf(IsDBNull(.Rows(0)("C99")) = True, 0, .Rows(0)("C99"))
                mvarIsReversed = IIf(IsDBNull(.Rows(0)("IsReversed")) = True, 0, .Rows(0)("IsReversed"))
                mvarCashHandlingChgPattern = IIf(IsDBNull(.Rows(0)("CashHandlingChgPattern")) = True, "", .Rows(0)("CashHandlingChgPattern"))
                mvarCashHandlingChgSubPattern = IIf(IsDBNull(.Rows(0)("CashHandlingChgSubPattern")) = True, "", .Rows(0)("CashHandlingChgSubPattern"))
                mvarCashHandlingChgAmount = IIf(IsDBNull(.Rows(0)("CashHandlingChgAmount")) = True, 0, .Rows(0)("CashHandlingChgAmount"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into rsMain.Rows(0). It only changes the in-memory row; nothing
    ''' here saves it to the database.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' TrnDate is written as it stands, so a DBNull loaded by FillProperties goes back
                ' unchanged.
                .Rows(0)("TrnDate") = TrnDate
                ' A zero key or count is stored as null. FillProperties reads that null back as 0,
                ' so the round trip keeps the value.
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("Acno") = IIf(AcNo = 0, DBNull.Value, AcNo)
                ' DepositNumber, Amount, ScrollID, Status, Authorised, EntryNode, CurrencyRate,
                ' CurrencyAmount and IsReversed are written even when zero, so those columns get
                ' 0, not null.
                .Rows(0)("DepositNumber") = DepositNumber
                .Rows(0)("CashierNumber") = IIf(CashierNumber = 0, DBNull.Value, CashierNumber)
                .Rows(0)("Amount") = Amount
                .Rows(0)("CashierID") = IIf(CashierID = 0, DBNull.Value, CashierID)
                ' The test reads mvarTokenID but the value written is TokenID. Val keeps only the
                ' leading digits: "0" or "abc" gives 0 and stores null, while "12" stores the
                ' token.
                .Rows(0)("TokenID") = IIf(Trim(mvarTokenID) = "" Or Val(mvarTokenID) = 0, DBNull.Value, TokenID)
                .Rows(0)("ScrollID") = ScrollID
                .Rows(0)("C10000") = IIf(C10000 = 0, DBNull.Value, C10000)
                .Rows(0)("C5000") = IIf(C5000 = 0, DBNull.Value, C5000)
                .Rows(0)("C2000") = IIf(C2000 = 0, DBNull.Value, C2000)
                .Rows(0)("C1000") = IIf(C1000 = 0, DBNull.Value, C1000)
                .Rows(0)("C500") = IIf(C500 = 0, DBNull.Value, C500)
                .Rows(0)("C200") = IIf(C200 = 0, DBNull.Value, C200)
                .Rows(0)("C100") = IIf(C100 = 0, DBNull.Value, C100)
                .Rows(0)("C50") = IIf(C50 = 0, DBNull.Value, C50)
                .Rows(0)("C25") = IIf(C25 = 0, DBNull.Value, C25)
                .Rows(0)("C20") = IIf(C20 = 0, DBNull.Value, C20)
                .Rows(0)("C10") = IIf(C10 = 0, DBNull.Value, C10)
                .Rows(0)("C5") = IIf(C5 = 0, DBNull.Value, C5)
                .Rows(0)("C2") = IIf(C2 = 0, DBNull.Value, C2)
                .Rows(0)("C1") = IIf(C1 = 0, DBNull.Value, C1)
                .Rows(0)("Coins") = IIf(Coins = 0, DBNull.Value, Coins)
                .Rows(0)("C250") = IIf(C250 = 0, DBNull.Value, C250)
                .Rows(0)("Coin1") = IIf(Coin1 = 0, DBNull.Value, Coin1)
                .Rows(0)("Coin2") = IIf(Coin2 = 0, DBNull.Value, Coin2)
                .Rows(0)("Coin5") = IIf(Coin5 = 0, DBNull.Value, Coin5)
                .Rows(0)("Coin10") = IIf(Coin10 = 0, DBNull.Value, Coin10)
                .Rows(0)("OptionId") = IIf(OptionId = 0, DBNull.Value, OptionId)
                .Rows(0)("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
                .Rows(0)("Status") = Status
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("EntryNode") = EntryNode
                ' Same condition as in FillProperties. When it holds, TempToCashierNo is stored,
                ' because ToCashierNo was forced to 0 on load.
                If (OptionId = 13 And CrDr = 1) And Not (getBankNature() <> BankNatureEnum.SBBank AndAlso getBankNature() <> BankNatureEnum.enmBankNature_BranchBanking AndAlso getBankNature() <> BankNatureEnum.CoOperativeBank AndAlso getBankNature() <> BankNatureEnum.CBIBankGroup AndAlso TellerToTellerAckReq() = False) And OrgOptionId = 12 Then
                    'These will be auto acknowledged upon wininit/wincloseDay, will be like a regular cashbook entry
                    .Rows(0)("ToCashierNo") = IIf(TempToCashierNo = 0, DBNull.Value, TempToCashierNo)
                Else
                    ' Otherwise ToCashierNo is stored, and 0 becomes null.
                    .Rows(0)("ToCashierNo") = IIf(ToCashierNo = 0, DBNull.Value, ToCashierNo)
                End If
                .Rows(0)("RecdByCashier") = IIf(RecdByCashier = 0, DBNull.Value, RecdByCashier)
                ' An empty currency code is stored as null. FillProperties maps that null back to
                ' an empty string.
                .Rows(0)("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0)("CurrencyRate") = mvarCurrencyRate
                .Rows(0)("CurrencyAmount") = mvarCurrencyAmount
                .Rows(0)("C99") = IIf(mvarC99 = 0, DBNull.Value, mvarC99)
                .Rows(0)("IsReversed") = mvarIsReversed
                ' Empty cash-handling patterns and a zero charge amount become null, matching the
                ' defaults FillProperties applies when reading.
                .Rows(0)("CashHandlingChgPattern") = IIf(mvarCashHandlingChgPattern = "", DBNull.Value, mvarCashHandlingChgPattern)
                .Rows(0)("CashHandlingChgSubPattern") = IIf(mvarCashHandlingChgSubPattern = "", DBNull.Value, mvarCashHandlingChgSubPattern)
                .Rows(0)("CashHandlingChgAmount") = IIf(mvarCashHandlingChgAmount = 0, DBNull.Value, mvarCashHandlingChgAmount)
            End With

        Catch ex As Exception
            ' Column or type errors from any assignment above are rethrown with the name FillRs.
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#End Region

End Class
