''' <summary>
''' Plain public-field record for one bill entry. It holds the batch, branch, type, year and number
''' that identify the entry, the amount with its commission, postage, exchange, rebate and interest
''' figures, and the credited and received totals.
''' </summary>
Public Class iICCRemDtl
    Public BatchNo As Int64
    Public cType1 As String
    Public branchcode As Int64
    Public billtype As Int64
    Public billyear As Int32
    Public number As Int64
    Public Amount As Double
    Public Commission As Double
    Public Postage As Double
    Public Exchange As Double
    Public Rebate As Double
    Public ODInterest As Double
    Public CreditAmount As Double
    Public ReceiveAmount As Double
    Public BaseType As Int64
    Public CommissionPattern As Int32
    Public PostagePattern As Int32
    Public FormCReceived As Int16

End Class
