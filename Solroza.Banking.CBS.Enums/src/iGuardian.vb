''' <summary>
''' Plain public-field record holding a name with branch, account and deposit numbers.
''' </summary>
Public Class iGuardian

    Public Auto As Int64
    Public branchcode As Int64
    Public Acno As Double
    Public DepositNumber As Int32
    Public Name As String
End Class
