''' <summary>
''' Data access for the accrued (awaited) interest of deposits. bDepositMaster's extension,
''' conversion and due-date checks declare it but call no member of it yet.
''' </summary>
Public Class dAwxInterest
    Inherits DataCommon
End Class
