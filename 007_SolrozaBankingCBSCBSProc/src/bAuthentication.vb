' Declared by bAccounts.Pass (oAuthentication), which calls no member of it yet.
Public Class bAuthentication
    Inherits BusinessCommon
End Class
