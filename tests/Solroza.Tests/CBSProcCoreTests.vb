' Calls BusinessCommon and a few business classes directly to pin rounding, cheque date checks,
' charge ceilings and field validation, with no database needed. Each test builds its own objects.
Imports Solroza.Banking.CBS.CBSProc

' BusinessCommon rules the business classes rest on, run without a database.
Public Class CBSProcCoreTests

    <Fact>
    Public Sub AmountRoundOff_SmallStepRoundsTheFractionHalfUp()
        Dim bc As New BusinessCommon
        ' With a step of 0.05, 12.37 lands on 12.35. A negative amount rounds by size and keeps
        ' its sign, and a step of 0 returns the amount unchanged.
        Assert.Equal(12.35D, bc.AmountRoundOff(12.37D, 0.05F))
        Assert.Equal(-12.35D, bc.AmountRoundOff(-12.37D, 0.05F))
        Assert.Equal(7.77D, bc.AmountRoundOff(7.77D, 0))
    End Sub

    <Fact>
    Public Sub AmountRoundOff_LargeStepDropsTheFractionFirstUnlessOld()
        Dim bc As New BusinessCommon
        ' With a step of 10, 124.9 drops to 124 and rounds down to 120. 125.3 drops to 125, a
        ' midpoint, and rounds up to 130.
        Assert.Equal(120D, bc.AmountRoundOff(124.9D, 10))
        Assert.Equal(130D, bc.AmountRoundOff(125.3D, 10))
        Assert.Equal(130D, bc.AmountRoundOff(125D, 10, True))
    End Sub

    <Fact>
    Public Sub IsDateValid_TellsStaleAndPostDatedCheques()
        Dim bc As New BusinessCommon
        Dim msg As String = ""
        ' Counting six months from 10-Jan-2024, 9-Jul is still valid and 10-Jul is already stale.
        ' A cheque dated after the working date is post-dated.
        Assert.True(bc.IsDateValid(#1/10/2024#, #7/9/2024#, msg, 6))
        Assert.Equal("", msg)
        Assert.False(bc.IsDateValid(#1/10/2024#, #7/10/2024#, msg, 6))
        Assert.Equal("Cheque is Stale", msg)
        Assert.False(bc.IsDateValid(#7/11/2024#, #7/10/2024#, msg, 6))
        Assert.Equal("Cheque is Post-Dated", msg)
        Assert.False(bc.IsDateValid(DBNull.Value, #7/10/2024#, msg, 6))
        Assert.Equal("Date Can Not be Blank", msg)
        ' The clearing check lets a post-dated cheque pass.
        Assert.True(bc.IsDateValidCLG(#7/11/2024#, #7/10/2024#, msg, 6))
    End Sub

    <Fact>
    Public Sub ChargeBlocksRoundUpToWholeUnits()
        Dim cc As New bChargeCalc
        Assert.Equal(3.0, cc.Ceil(2.1))
        Assert.Equal(2.0, cc.Ceil(2))
        ' Ceil rounds toward positive infinity, so -2.5 becomes -2.
        Assert.Equal(-2.0, cc.Ceil(-2.5))
    End Sub

    <Fact>
    Public Sub RemittanceParameterNeedsAnAccountNumber()
        Dim rp As New bRemitParameters
        Assert.False(rp.IsValidAccount(0, Solroza.Banking.CBS.Enums.EnumClass.RemittanceParam.DemandDraft))
        Assert.Contains(New BusinessCommon().GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1108").Trim(), rp.ErrorStr)
    End Sub

    <Fact>
    Public Sub CourierNeedsACompanyName()
        Dim cm As New bCourierMaster With {.CompanyName = "  "}
        Assert.False(cm.IsValid())
        Assert.NotEqual("", cm.ErrorStr.Trim())
        cm.CompanyName = "Blue Dart"
        Assert.True(cm.IsValid())
    End Sub
End Class
