' Works out service tax on a charge, and runs a minimum-balance charge pass over ranges of
' branches and account types, as part of the bChargeCalcARS class. GetServiceTaxApplicableAUCB
' rounds the incoming charge and finds the tax pattern row whose validity date and amount band
' cover it. It then splits the tax into a head part and add-on parts and returns the total tax.
' Through its ByRef arguments it also hands back the adjusted charge, a caret-and-pipe break-up
' string and voucher lines. SplfCalculateChargesForPeriod reads its ranges and dates from class
' state, builds a per-terminal temporary table for each branch and type, and calls
' CalculateChargesOnMinimumBalanceSPL for each account. It calls ApplyCharge at the end only when
' PartyEffect is set and rsFinalOutPut exists.
Option Strict Off
Option Explicit On
Imports System.Web
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bChargeCalcARS
	Inherits BusinessCommon


    ''' <summary>
    ''' Returns the total tax, head plus add-ons, for one charge. It returns zero when there is no
    ''' tax master record, when the record is deleted, when no pattern row covers the charge on
    ''' pWorkingDate, or when the matching row has no flat amount and no rate. pInOutComm_Chg comes
    ''' back rounded and, where the tax was included in it, reduced by that tax.
    ''' pServiceTaxApplicable and pOutTaxCalcInd are set as soon as a live tax master record is
    ''' found, even if no pattern row then matches.
    ''' </summary>
    Private Function GetServiceTaxApplicableAUCB(ByVal pChargesNo As Integer, ByVal pRetPLAcno As Double, ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByVal pWorkingDate As Object, ByRef pInOutComm_Chg As Decimal, ByRef pOutTaxCalcInd As Byte, ByRef pOutSTaxBreakUp As String, ByRef pOutSTaxVoucherInfo As String, Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByRef pChargesRoundOff As Decimal = 0, Optional ByVal pDefChg_CommAmt As Decimal = 0) As Decimal
        Const cSubModuleName As String = "GetServiceTaxApplicableAUCB"

        Dim mTaxHeadCode As Short
        Dim mTaxPatCode As Short
        Dim oBTaxMaster As bsTaxMaster
        Dim oSTax As bChargesSubPatternSTaxMst
        Dim oSTaxAddOns As dSTaxAddOns
        Dim oSTaxPatterns As dSTaxPatterns
        Dim mGlAcNo As Double
        Dim mAddOnGlAcNo As Double
        Dim mSTaxVoucherInfo As String
        Dim mPrincipleVoucherInfo As String
        Dim mSTaxBreakUpInfo As String
        Dim mAddOnVoucherInfo As String
        Dim mAddOnBreakUpInfo As String

        Dim mSTaxRate As Single
        Dim mSTaxExemption As Single
        Dim mAddOnRate As Single
        Dim mAddOnExemption As Single
        Dim mSTaxAddonAmt As Decimal

        Dim rsAddOns As DataTable
        Dim rsSTaxPatterns As DataTable
        Dim oRequested As Decimal
        Dim mTaxableAmt As Decimal
        Dim mPrincipleAndSTaxAmount As Decimal
        Dim mSTaxRound As Decimal

        mSTaxBreakUpInfo = ""

        Try
            ' Only positive charges are rounded; zero or negative amounts pass through unchanged.
            ' With no round-off unit the amount is cut, not rounded, to two decimals, so 10.239
            ' becomes 10.23.
            If pInOutComm_Chg > 0 Then
                If pChargesRoundOff = 0 Then
                    pInOutComm_Chg = Math.Floor(pInOutComm_Chg * 100) / 100
                Else
                    pInOutComm_Chg = AmountRoundOff(pInOutComm_Chg, pChargesRoundOff, False)
                End If
            End If

            mTaxableAmt = 0
            mPrincipleAndSTaxAmount = 0

            ' Cleared here so a no-tax result hands back an empty voucher string; the break-up
            ' string is cleared before the Try.
            pOutSTaxVoucherInfo = ""
            oSTax = New bChargesSubPatternSTaxMst

            If oSTax.GetRecord(pPatternNo, pSubPatternNo) Then

                If oSTax.Status <> GetRecordConditionEnum.Only_Deleted_Records Then 'if Record is not deleted
                    pServiceTaxApplicable = True
                    pOutTaxCalcInd = oSTax.TaxCalcInd
                    mTaxHeadCode = oSTax.STaxCode
                    mTaxPatCode = oSTax.STaxPatCode

                    oSTaxPatterns = New dSTaxPatterns
                    rsSTaxPatterns = oSTaxPatterns.GetListByTaxCode_PatternCode(mTaxHeadCode, mTaxPatCode)

                    If rsSTaxPatterns.Rows.Count <> 0 Then
                        ' Rows are scanned in table order and the first row that is in date and in
                        ' band wins, because the Exit Function at the end of this block leaves the
                        ' loop. Rows with a null ValidTo are never used.
                        For Each row As DataRow In rsSTaxPatterns.Rows
                            If Not IsDBNull(row("ValidTo")) Then
                                If CDate(row("ValidTo")) >= CDate(pWorkingDate) Then

                                    ' Both band limits are inclusive, so a charge of 500 matches a
                                    ' row from 0 to 500 and a row from 500 to 1000, whichever
                                    ' comes first.
                                    If CDec(row("ToRS")) >= pInOutComm_Chg And CDec(row("FromRS")) <= pInOutComm_Chg Then

                                        ' Null flat, percentage, round and exemption columns are
                                        ' all read as zero.
                                        oRequested = CDec(IIf(IsDBNull(row("Flat")), 0, row("Flat")))
                                        mSTaxRate = CSng(IIf(IsDBNull(row("Percentage")), 0, row("Percentage")))
                                        mSTaxRound = CDec(IIf(IsDBNull(row("Round")), 0, row("Round")))
                                        mSTaxExemption = CSng(IIf(IsDBNull(row("Exemption")), 0, row("Exemption")))


                                        ' A flat amount overrides the rate and is taken as the tax
                                        ' itself, before exemption and rounding are applied.
                                        If oRequested > 0 Then
                                            mTaxableAmt = oRequested
                                        Else
                                            ' A zero rate with no flat amount means no tax. Exit
                                            ' Function still passes through Finally, which fills
                                            ' in the outputs, here an empty break-up and a zero
                                            ' return.
                                            If mSTaxRate = 0 Then
                                                mTaxableAmt = 0
                                                mPrincipleAndSTaxAmount = 0
                                                Exit Function
                                            End If
                                            ' TaxCalcInd 1 puts the tax on top of the charge, so
                                            ' 100 at 18% gives 18; any other value treats the
                                            ' charge as tax-included.
                                            If oSTax.TaxCalcInd = 1 Then
                                                If pDefChg_CommAmt > 0 Then
                                                    If (Not HttpContext.Current Is Nothing) Then
                                                        If Not HttpContext.Current.Request Is Nothing Then
                                                            If ((HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 _
                                                            Or HttpContext.Current.Request("IsDel") > 0)) Then
                                                                ' For authorise, view, print or delete requests
                                                                ' given a default amount, the tax is taken on the
                                                                ' charge without its tax. For example 118 at 18%
                                                                ' gives 118 * 100 / 118 = 100, then 100 * 18 / 100
                                                                ' = 18.
                                                                mTaxableAmt = pInOutComm_Chg * 100 / (100 + mSTaxRate)
                                                                mTaxableAmt = mTaxableAmt * mSTaxRate / 100
                                                            Else
                                                                mTaxableAmt = pInOutComm_Chg * mSTaxRate / 100
                                                            End If
                                                        Else
                                                            mTaxableAmt = pInOutComm_Chg * mSTaxRate / 100
                                                        End If

                                                    Else
                                                        mTaxableAmt = pInOutComm_Chg * mSTaxRate / 100
                                                    End If

                                                Else
                                                    mTaxableAmt = pInOutComm_Chg * mSTaxRate / 100
                                                End If
                                            Else
                                                ' Tax-included split: 118 at 18% gives 118 * 18 /
                                                ' 118 = 18, leaving 100 as the charge once it is
                                                ' reduced further down.
                                                mTaxableAmt = pInOutComm_Chg * mSTaxRate / (100 + mSTaxRate)
                                            End If
                                        End If

                                        ' Exemption is a percentage taken off the tax, so 18 with
                                        ' a 25% exemption becomes 13.5.
                                        If mSTaxExemption > 0 Then
                                            mTaxableAmt = mTaxableAmt - (mTaxableAmt * mSTaxExemption / 100)
                                        End If

                                        ' With no round unit the tax is cut to two decimals, the
                                        ' same way the charge was.
                                        If mSTaxRound = 0 Then
                                            mTaxableAmt = Math.Floor(mTaxableAmt * 100) / 100
                                        Else
                                            mTaxableAmt = AmountRoundOff(mTaxableAmt, mSTaxRound, False)
                                        End If

                                        If oSTax.TaxCalcInd = 1 Then
                                            mSTaxBreakUpInfo = "Tax Calc Method ^Tax Calculated Above Charges^|"

                                        Else
                                            mSTaxBreakUpInfo = "Tax Calc Method ^Tax Is Included In The Charges^|"
                                        End If

                                        ' mGlAcNo stays zero in the voucher line when the tax code
                                        ' has no master record.
                                        oBTaxMaster = New bsTaxMaster
                                        If oBTaxMaster.GetRecord(oSTax.STaxCode) Then
                                            mGlAcNo = oBTaxMaster.GlAcNo
                                        End If
                                        oBTaxMaster = Nothing

                                        ' The tax comes out of the charge only where it was
                                        ' included in it. That is always the case for tax-included
                                        ' patterns. For tax-on-top patterns it applies only to the
                                        ' authorise, view, print or delete case with a default
                                        ' amount, where the tax was backed out above.
                                        If oSTax.TaxCalcInd = 1 Then
                                            If pDefChg_CommAmt > 0 Then
                                                If (Not HttpContext.Current Is Nothing) Then
                                                    If Not HttpContext.Current.Request Is Nothing Then
                                                        If ((HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 _
                                                        Or HttpContext.Current.Request("IsDel") > 0)) Then
                                                            pInOutComm_Chg = pInOutComm_Chg - mTaxableAmt
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            pInOutComm_Chg = pInOutComm_Chg - mTaxableAmt
                                        End If

                                        ' This second pass uses the same round unit that the
                                        ' earlier rounding already applied when it was nonzero.
                                        If mSTaxRound > 0 Then
                                            mTaxableAmt = AmountRoundOff(mTaxableAmt, mSTaxRound, False)
                                        End If
                                        ' The ¥ marks where the final charge amount goes; Finally
                                        ' replaces it once pInOutComm_Chg holds its last value.
                                        mSTaxBreakUpInfo = mSTaxBreakUpInfo & "Actual Charges Amount ^^" & "¥" & "|"


                                        'Inserting Data for Principle Voucher
                                        mPrincipleVoucherInfo = pChargesNo & "^" & pChargesNo & "^" & pChargesNo & "^¥^0" & "^" & pRetPLAcno


                                        'Inserting Data for AddOns Tax
                                        oSTaxAddOns = New dSTaxAddOns
                                        ' Add-on rows are looked up by the same tax code and
                                        ' pattern code as the head tax.
                                        rsAddOns = oSTaxAddOns.GetListByTax_PatternCode(mTaxHeadCode, mTaxPatCode)

                                        ' Only the add-on loop runs inside this block. The tax head
                                        ' line, voucher info and returned total are built after it,
                                        ' with or without add-on rows.
                                        If rsAddOns.Rows.Count <> 0 Then

                                            For Each rowdt As DataRow In rsAddOns.Rows

                                                ' Reset for each row, so an add-on skipped for a
                                                ' zero rate leaves no amount for the voucher test
                                                ' below.
                                                mSTaxAddonAmt = 0

                                                mAddOnRate = CSng(IIf(IsDBNull(rowdt("Rate")), 0, rowdt("Rate")))
                                                mAddOnExemption = CSng(IIf(IsDBNull(rowdt("Exemption")), 0, rowdt("Exemption")))

                                                If mAddOnRate > 0 And mSTaxRate > 0 Then

                                                    ' Each add-on is carved out of the head tax in
                                                    ' proportion to its rate. A tax of 18 at head rate
                                                    ' 18 with an add-on rate of 2 gives 18 * 2 / 18 = 2.
                                                    ' The head rate is checked to be nonzero just above,
                                                    ' so this never divides by zero.
                                                    mSTaxAddonAmt = Math.Round(mTaxableAmt * mAddOnRate / mSTaxRate, 2)

                                                    If mAddOnExemption > 0 And mAddOnRate > 0 Then
                                                        mSTaxAddonAmt = mSTaxAddonAmt - (mSTaxAddonAmt * mAddOnExemption / 100)
                                                    End If

                                                    ' mPrincipleAndSTaxAmount holds the sum of the
                                                    ' add-ons until it is turned into the grand total
                                                    ' after the loop.
                                                    mPrincipleAndSTaxAmount = mPrincipleAndSTaxAmount + mSTaxAddonAmt

                                                    'Changed On 05/03/2004
                                                    If oSTax.TaxCalcInd = 1 Then
                                                        If pDefChg_CommAmt > 0 Then
                                                            If (Not HttpContext.Current Is Nothing) Then
                                                                If Not HttpContext.Current.Request Is Nothing Then
                                                                    If ((HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 _
                                                                    Or HttpContext.Current.Request("IsDel") > 0)) Then
                                                                        ' The add-on is already part of the tax deducted above.
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    End If

                                                    ' The charge is floored at zero only when an add-on
                                                    ' with a positive rate is processed; with no such
                                                    ' row, a negative charge is left as it is.
                                                    If pInOutComm_Chg < 0 Then  'If Negative Value is there Make IT 0
                                                        pInOutComm_Chg = 0
                                                    End If
                                                End If

                                                ' Only add-ons with a positive amount get a break-up
                                                ' entry and a voucher line, and each voucher line
                                                ' ends in a pipe.
                                                If mSTaxAddonAmt > 0 Then
                                                    ' A null add-on GL account is written as zero.
                                                    mAddOnGlAcNo = CDbl(IIf(IsDBNull(rowdt("GlAcNo")), 0, rowdt("GlAcNo")))

                                                    mAddOnBreakUpInfo = mAddOnBreakUpInfo & "AddOn Tax " & "^" & rowdt("Descr") & "^" & mSTaxAddonAmt & "|"
                                                    mAddOnVoucherInfo = mAddOnVoucherInfo & rowdt("TaxAddONItemCode") & "^" & oSTax.STaxPatCode & "^" & pChargesNo & "^" & mSTaxAddonAmt & "^" & mAddOnGlAcNo & "^" & pRetPLAcno & "|"

                                                End If
                                            Next
                                        End If

                                            ' The head tax is reported net of the add-ons. In the
                                            ' example, 18 - 2 = 16 goes to the tax head line and
                                            ' its voucher, while 2 goes to the add-on.
                                            mTaxableAmt = mTaxableAmt - mPrincipleAndSTaxAmount

                                            ' Fields are separated by carets and entries by pipes,
                                            ' and the add-on entries follow the head entry.
                                            mSTaxBreakUpInfo = mSTaxBreakUpInfo & "Tax Head/Pattern Name ^" & oSTax.DispTaxCodeDescr & "/" & oSTax.DispTaxPatCodeDescr & "^" & Format(mTaxableAmt, "0.00") & "|" & mAddOnBreakUpInfo

                                            ' Field order is code, pattern, charge number, amount,
                                            ' GL account, PL account, the same as the add-on
                                            ' lines, which carry TaxAddONItemCode in the first
                                            ' field.
                                            mSTaxVoucherInfo = oSTax.STaxCode & "^" & oSTax.STaxPatCode & "^" & pChargesNo & "^" & mTaxableAmt & "^" & mGlAcNo & "^" & pRetPLAcno

                                            ' Adding the add-ons back gives the whole tax again,
                                            ' 16 + 2 = 18, and that is the returned value.
                                            mPrincipleAndSTaxAmount = mTaxableAmt + mPrincipleAndSTaxAmount

                                            If mSTaxRound > 0 Then
                                                mPrincipleAndSTaxAmount = AmountRoundOff(mPrincipleAndSTaxAmount, mSTaxRound, False)
                                            End If

                                            ' The voucher string is the principal line, then the
                                            ' head line, then the add-on lines. The principal
                                            ' line's ¥ later becomes the final charge.
                                            pOutSTaxVoucherInfo = mPrincipleVoucherInfo & "|" & mSTaxVoucherInfo & "|" & mAddOnVoucherInfo

                                        Exit Function
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are rethrown wrapped with the method and module names. Finally still runs
            ' first and sets the ByRef outputs.
            Throw basGen.LANVOVEXError(ex, cSubModuleName, gModuleName)
        Finally
            ' Under Option Strict Off, Replace turns the decimal charge into text. The break-up
            ' and the principal voucher therefore show the charge after rounding and after any tax
            ' deduction.
            mSTaxBreakUpInfo = Replace(mSTaxBreakUpInfo, "¥", pInOutComm_Chg)
            pOutSTaxVoucherInfo = Replace(pOutSTaxVoucherInfo, "¥", pInOutComm_Chg)

            ' The return value is zero on every path that did not reach the end of a matching row.
            GetServiceTaxApplicableAUCB = mPrincipleAndSTaxAmount
            pOutSTaxBreakUp = mSTaxBreakUpInfo
            oSTax = Nothing
            rsSTaxPatterns = Nothing
            oSTaxPatterns = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns Nothing on success. A nonzero pForSingleAcNo narrows each account list to that one
    ''' account. The method relies on StartBranch, EndBranch, StartAcType, EndAcType, Startdate,
    ''' EndDate, PartyEffect and rsFinalOutPut already being set on the instance.
    ''' </summary>
    Public Function SplfCalculateChargesForPeriod(Optional ByRef pForSingleAcNo As Double = 0, Optional ByVal blnFollowBaseTypeRules As Boolean = True, Optional ByVal pCalBasisValue As Object = vbNullString, Optional ByVal pTerminalId As Integer = 1, Optional ByVal pCheckBalance As Boolean = False, Optional ByVal pGenerateSingleVoucherForPL As Boolean = False)
        Const cSubModuleName = "SplfCalculateChargesForPeriod"

        Dim mMinBalTempTableName As String
        Dim strMessage As String
        Dim lngCount As Integer

        Dim oAccountTypeNew As dAccountType
        Dim oAccountMst As dAccounts
        Dim oBrGradeAcTypeChargeNew As dBrGradeAcTypeCharges
        Dim dblFromAc As Double
        Dim dblToAc As Double
        ' Created at declaration, so Finally can read DBType even when the Try fails early.
        Dim oChargeCalc As dChargeCalc = New dChargeCalc
        Dim oBranchMaster As dBranchMaster
        Dim rsAcNoList As DataTable
        Dim rsAcType As DataTable
        Dim rsBranchList As DataTable
        Dim strAcName As String
        Dim dtOpeningDate As Date

        Try
            oBranchMaster = New CBSData.dBranchMaster
            oAccountTypeNew = New CBSData.dAccountType
            oAccountMst = New CBSData.dAccounts
            oBrGradeAcTypeChargeNew = New CBSData.dBrGradeAcTypeCharges

            rsBranchList = oBranchMaster.GetRangeOfRecords(StartBranch, EndBranch)
            rsAcType = oAccountTypeNew.GetRangeOfRecords(StartAcType, EndAcType)

            ' Every branch in the range is paired with every account type in the range.
            For Each rowBranchList As DataRow In rsBranchList.Rows
                For Each rowAcType As DataRow In rsAcType.Rows
                    If pForSingleAcNo = 0 Then
                        rsAcNoList = oAccountMst.GetRangeOfRecordsForAcMst(rowAcType("Code"), rowBranchList("Code"), 0, False, Date.MinValue, Date.MinValue, 0, False, False, False, "", False, Date.MinValue)
                    Else
                        rsAcNoList = oAccountMst.GetRangeOfRecordsForAcMst(rowAcType("Code"), rowBranchList("Code"), pForSingleAcNo, False, Date.MinValue, Date.MinValue, 0, False, False, False, "", False, Date.MinValue)
                    End If


                    ' On SQL Server the ## prefix makes a global temporary table. The terminal id
                    ' suffix gives each terminal its own table name, so terminal 3 uses
                    ' ##Charges3.
                    If oChargeCalc.DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                        mMinBalTempTableName = "##Charges" & pTerminalId
                    Else
                        mMinBalTempTableName = "Charges" & pTerminalId
                    End If


                    ' The True and False calls give the from and to account numbers for this
                    ' branch and type, which bound the temporary table build.
                    dblFromAc = GetAccountNumberFromACType(rowBranchList("code"), rowAcType("Code"), True)
                    dblToAc = GetAccountNumberFromACType(rowBranchList("code"), rowAcType("Code"), False)


                    ' The temporary table is rebuilt for each branch and type pair, using that
                    ' account range and Startdate.
                    oChargeCalc.CreateTempTableForMinBal(mMinBalTempTableName, dblFromAc, dblToAc, Startdate)
                    ' The counter restarts for each pair, so progress counts run within one
                    ' account type.
                    lngCount = 0

                    For Each rowAcNoList As DataRow In rsAcNoList.Rows
                        strAcName = CStr(IIf(IsDBNull(rowAcNoList("Name")), "", rowAcNoList("Name")))
                        dtOpeningDate = CDate(rowAcNoList("OpeningDate"))

                        lngCount = lngCount + 1
                        ' Produces text such as "Processing Record 3\40 For A/c type SB", which is
                        ' passed along with each account.
                        strMessage = "Processing Record " & lngCount & "\" & rsAcNoList.Rows.Count & " For A/c type " & rowAcType("AlphaCode")

                        Call CalculateChargesOnMinimumBalanceSPL(rowAcNoList("AcNo"), pTerminalId, rowAcType("ChargeReceivedAccount"), strMessage)

                    Next
                Next
            Next


            ' Charges are posted only after every branch and type has been processed, and only
            ' when PartyEffect is on and rsFinalOutPut has been set.
            If PartyEffect Then
                If Not rsFinalOutPut Is Nothing Then
                    ApplyCharge(Startdate, EndDate, StartBranch, EndBranch, pCheckBalance, pGenerateSingleVoucherForPL)
                End If
            End If

            Return Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, cSubModuleName, gModuleName)
        Finally
            ' Only SQL Server drops the temporary table here; on other databases, the table named
            ' Charges plus the terminal id is left in place.
            If oChargeCalc.DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                oChargeCalc.DropTempTableExist(mMinBalTempTableName, False)
            End If
            oBranchMaster = Nothing
            oAccountTypeNew = Nothing
            oAccountMst = Nothing
        End Try
    End Function


End Class
