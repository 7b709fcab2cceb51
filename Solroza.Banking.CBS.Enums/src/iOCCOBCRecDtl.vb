''' <summary>
''' Plain public-field record for one received bill. It holds its identifiers and year, the amount
''' with its commission, postage, exchange, rebate and interest figures, and the credited total. It
''' also holds return details: a returned indicator, a return code, charges and postage, and a GL
''' account number.
''' </summary>
Public Class iOCCOBCRecDtl
    Public OCCReceivetransactionCode As Int64
    Public BatchNo As Int64
    Public BaseType As Int64
    Public branchcode As Int64
    Public billtype As Int64
    Public number As Int64
    Public receiveyear As Int32
    Public OCCAmount As Double
    Public Commission As Double
    Public Postage As Double
    Public Exchange As Double
    Public Rebate As Double
    Public ODInterest As Double
    Public CreditAmount As Double
    Public Returned As Int32
    Public ReturnCode As Int64
    Public ReturnCharges As Double
    Public GLAccountNo As Double
    Public ReturnPostage As Double
End Class
