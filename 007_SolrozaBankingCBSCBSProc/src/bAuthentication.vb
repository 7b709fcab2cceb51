' Declared by bAccounts.Pass (oAuthentication), which calls no member of it.
Public Class bAuthentication
    Inherits BusinessCommon
End Class
