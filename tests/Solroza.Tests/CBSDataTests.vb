' Builds Crystal Reports cash books from in-memory tables and reads their text objects back, then
' checks message lookup, report heading tokens, clearing table names, change-history codes and
' receipt amount parsing. Each test makes its own objects and shares no state; Text is the one
' helper, used by both cash-book tests.
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.CBSData

' CBSData rules that run without a database server.
Public Class CBSDataTests

    ''' <summary>
    ''' Finds a report object by name and casts it to a text object, so a name that is not a text
    ''' object fails the cast. Friend lets other test classes read report text the same way.
    ''' </summary>
    Friend Shared Function Text(ByVal rpt As ReportDocument, ByVal sName As String) As String
        Return CType(rpt.ReportDefinition.ReportObjects(sName), TextObject).Text
    End Function

    <Fact>
    Public Sub CashBookReportHoldsItsDataAndTheClosingBalance()
        Dim dt As New DataTable("CashBook")
        dt.Columns.Add("AcNo", GetType(Double))
        dt.Columns.Add("Amount", GetType(Decimal))
        dt.Rows.Add(1001, 300D)
        ' 1000, 300 and 500 are the figures the closing balance below is worked from.
        Dim rpt As ReportDocument = New ClsReportBr1(False).GetCashBookRs(dt, #6/10/2024#, 1000D, 300D, 500D, "INR", #6/10/2024#, 1, "TELLER1", 3)

        ' The report's first table gets the rows passed in, compared by value.
        Assert.Equal(dt.Rows(0).ItemArray, DirectCast(rpt.Database.Tables(0).DataSource, DataTable).Rows(0).ItemArray)
        ' Credits lower the balance and debits raise it: 1000 - 300 + 500.
        Assert.Equal("1200.00", Text(rpt, "CloseBal"))
        Assert.Equal("One Thousand Two Hundred Only", Text(rpt, "Rupees"))
        ' The heading shows the date as dd/MMM/yyyy and names the currency passed.
        Assert.Equal("Clean Cash Book/DayBook As On 10/Jun/2024 For INR Currency", Text(rpt, "Text16"))
        Assert.Equal("User ID : TELLER1/3", Text(rpt, "Text15"))
    End Sub

    <Fact>
    Public Sub CashBookOfTheSecondLayoutClosesWithTheDaysPayments()
        Dim dt As New DataTable("CashBook")
        dt.Columns.Add("AcNo", GetType(Double))
        ' Opening 700 with receipts of 300 passed as 1000, payments 200: closing 1000 - 200.
        Dim rpt As ReportDocument = New ClsReportBr1(False).GetCashBookRsCYTENOR(dt, #6/10/2024#, 1000D, 300D, 200D, "INR", #6/10/2024#, 1, "TELLER1", 3)
        Assert.Equal("700.00", Text(rpt, "OpenBal"))
        Assert.Equal("800.00", Text(rpt, "CloseBal"))
    End Sub

    <Fact>
    Public Sub BusinessMessageComesFromTheResourcesWithItsValues()
        Dim db As New DataCommon
        Assert.Equal(" Account number cannot be zero.", db.GetBusinessMessage(DataCommon.BusinessResource.CommonResource, "Msg0002"))
        ' The two values fill the message's placeholders in order, 10 then 20.
        Assert.Equal(" DP Excess Report for Accounts 10 to 20 as on ", db.GetBusinessMessage(DataCommon.BusinessResource.ReportResource, "lblDpExcessReport1", "10", "20"))
        ' A key the resources lack comes back as itself; a blank key is refused.
        Assert.Equal("NoSuchKey", db.GetBusinessMessage(DataCommon.BusinessResource.TransResource, "NoSuchKey"))
        Assert.ThrowsAny(Of Exception)(Function() db.GetBusinessMessage(DataCommon.BusinessResource.TransResource, " "))
    End Sub

    <Fact>
    Public Sub ReportHeadingTokensFollowTheAprilToMarchYear()
        Dim rep As New dGLStatisticRep
        ' 15-Feb-2024 falls in the year April 2023 to March 2024, so the tokens give that year's
        ' first and last days. The branch token takes Main; Bank is not used by this format.
        Assert.Equal("From 01-Apr-2023 to 31-Mar-2024 at Main ", rep.DecodeFormat("From $FIRSTFINDT,1 to $LASTFINDT,1 at $BRANCHNAME,1 ", "15-Feb-2024", "Bank", "Main"))
        ' 10-May-2024 is past April, so the year starts 01-Apr-2024. A token the method does not
        ' know stays as written.
        Assert.Equal("Year 01-Apr-2024 $ODD,1 kept", rep.DecodeFormat("Year $FIRSTFINDT,1 $ODD,1 kept", "10-May-2024", "Bank", "Main"))
    End Sub

    <Fact>
    Public Sub InwardClearingRowsGoToTheTableOfTheirMonth()
        ' The name ends in the date's month and two-digit year: March 2024 gives 0324.
        Assert.Equal("ctsiwdetail0324", New dClearingTransactions().GetCTSInwardClgTableName(#3/15/2024#))
    End Sub

    <Fact>
    Public Sub ChangeHistoryCodesConvertBothWays()
        Dim ch As New dChangeHistory
        Assert.Equal("6566", ch.ConvertAPP("AB"))
        Assert.Equal("AB", ch.ConvertAPP("6566"))
        Assert.Equal("", ch.ConvertAPP(""))
    End Sub

    <Fact>
    Public Sub ReceiptAmountsReadBlankAsZeroAndRefuseText()
        Dim rp As New dReceiptPayment
        ' DBNull reads as 0 and surrounding spaces are ignored.
        Assert.Equal(0.0, rp.getDoubleValue(DBNull.Value))
        Assert.Equal(12.5, rp.getDoubleValue(" 12.5 "))
        Assert.ThrowsAny(Of FormatException)(Function() rp.getDoubleValue("abc"))
    End Sub

End Class
