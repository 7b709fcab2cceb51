''' <summary>
''' Data access for transactions read by plain SQL. bDepositMaster's extension and conversion
''' checks declare it but call no member of it yet.
''' </summary>
Public Class dSqlTransactions
    Inherits DataCommon
End Class
