''' <summary>
''' Generates the owner's branch and expiry keys. Key generation is the maker's own tool and is
''' not part of this program: GenerateKey always refuses, so no key is made here.
''' </summary>
Public Class COwnerRegistration
    Public Function GenerateKey(ByVal pBranchName As String, ByVal pBankCode As String) As String
        Throw New NotSupportedException("Key generation is not available in this program.")
    End Function
End Class
