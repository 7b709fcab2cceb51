''' <summary>
''' Business object of the interest run. bDepositMaster's extension, conversion and due-date
''' checks declare it but call no member of it.
''' </summary>
Public Class bInterestRun
    Inherits BusinessCommon
End Class
