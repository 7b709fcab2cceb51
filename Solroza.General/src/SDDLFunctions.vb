''' <summary>
''' Turns a Windows security identifier into its "S-revision-authority-subauthorities" text through
''' advapi32 and kernel32 Declare statements. Two functions resolve an account name to a binary SID
''' with LookupAccountName, and the third copies SID bytes from an array it is given. All three then
''' read the revision byte, the six-byte identifier authority, the sub-authority count and each
''' sub-authority. The SID functions return addresses held as Integer, and values are read from
''' those addresses with RtlMoveMemory.
''' </summary>
Module SDDLFunctions
    Declare Function InitializeSid Lib "advapi32.dll" (ByVal Sid As Integer, ByRef pIndentifierAuthority As Object, ByVal nSubAuthorityCount As Byte) As Integer

    Declare Function GetSidSubAuthority Lib "advapi32.dll" (ByRef pSid As Byte, ByVal nSubAuthority As Integer) As Integer

    Declare Function GetSidLengthRequired Lib "advapi32.dll" (ByVal nSubAuthorityCount As Byte) As Integer

    Declare Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal lpSystemName As String, ByRef Sid As Object, ByVal name As String, ByRef cbName As Integer, ByVal ReferencedDomainName As String, ByRef cbReferencedDomainName As Integer, ByRef peUse As Short) As Integer

    Declare Function GetSidSubAuthorityCount Lib "advapi32.dll" (ByRef pSid As Byte) As Integer

    Declare Function GetSidIdentifierAuthority Lib "advapi32.dll" (ByRef pSid As Byte) As Integer

    ''' <summary>
    ''' Both overloads alias RtlMoveMemory: the source is a raw address passed by value, and the
    ''' ByRef destination receives the bytes in a variable or from the first element of an array
    ''' onward.
    ''' </summary>
    Declare Sub CopyByValMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByVal Source As Integer, ByVal Length As Integer)

    Declare Sub CopyByValMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Integer, ByVal Source As Integer, ByVal Length As Integer)

    Declare Sub CopyByRefMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As Integer, ByRef Source As Object, ByVal Length As Integer)

    Declare Function LocalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByVal wBytes As Integer) As Integer

    Declare Function LocalFree Lib "kernel32" (ByVal hMem As Integer) As Integer

    Declare Function LookupAccountName Lib "advapi32.dll" Alias "LookupAccountNameA" (ByVal IpSystemName As String, ByVal IpAccountName As String, ByRef pSid As Byte, ByRef cbSid As Integer, ByVal ReferencedDomainName As String, ByRef cbReferencedDomainName As Integer, ByRef peUse As Short) As Integer

    Declare Function NetGetDCName Lib "NETAPI32.DLL" (ByRef ServerName As Byte, ByRef DomainName As Byte, ByRef DCNPtr As Integer) As Integer

    Declare Function NetApiBufferFree Lib "NETAPI32.DLL" (ByVal Ptr As Integer) As Integer

    Declare Function PtrToStr Lib "kernel32" Alias "lstrcpyW" (ByRef RetVal As Byte, ByVal Ptr As Integer) As Integer

    Declare Function GetLengthSid Lib "advapi32.dll" (ByRef pSid As Byte) As Integer

    ''' <summary>
    ''' Looks up strNTAccount with an empty system name and returns its SID as text, or an empty
    ''' string when the lookup fails.
    ''' </summary>
    Public Function Convert_BIN_To_SDDL(ByRef strNTDomain As String, ByRef strNTAccount As String) As String

        Dim Sid(512) As Byte
        Dim nWorkRelativeIdentifier As Long
        Dim strReferencedDomainName As String
        Dim iError As Integer
        Dim ptrAuthority As Integer
        Dim nAuthority(5) As Byte
        Dim nLoopCounter As Short
        Dim nSubAuthorityCount As Byte
        Dim nSubAuthority As Integer
        Dim SIZEOF_NULL As Short
        Dim SDDL As String
        ' SIZEOF_NULL is only the peUse output slot, which the lookup overwrites with the
        ' account's name-use kind; it is not read afterwards.
        SIZEOF_NULL = 1
        strReferencedDomainName = Space(512)
        iError = LookupAccountName("", strNTAccount, Sid(0), 512, strReferencedDomainName, 512, SIZEOF_NULL)
        If iError = 0 Then Return ""
        ptrAuthority = GetSidIdentifierAuthority(Sid(0))
        ' GetSidIdentifierAuthority returns the address of the six-byte authority inside Sid.
        ' Copying it out lets the code index it, and only byte 5, the lowest-order byte, goes into
        ' the text.
        CopyByValMemory(nAuthority(0), ptrAuthority, 6)
        ' Sid(0) is the revision byte. Str puts a leading space before non-negative numbers, which
        ' LTrim removes, so revision 1 and authority 5 give "S-1-5".
        SDDL = "S-" & LTrim(Str(Sid(0))) & "-" & LTrim(Str(nAuthority(5)))
        Dim rtn As Integer = GetSidSubAuthorityCount(Sid(0))
        ' The count call returns an address, so one byte is copied from it. For a count of 0 the
        ' loop bound is -1 and nothing is appended.
        CopyByValMemory(nSubAuthorityCount, rtn, 1)
        For nLoopCounter = 0 To nSubAuthorityCount - 1
            Dim rtn2 As Integer = GetSidSubAuthority(Sid(0), nLoopCounter)
            CopyByValMemory(nSubAuthority, rtn2, Len(nSubAuthority))
            nWorkRelativeIdentifier = nSubAuthority
            ' An Integer with its top bit set is negative, so the value is rebuilt as unsigned in
            ' a Long: bit pattern FFFFFFFF reads as -1, masking gives 2147483647, and adding
            ' 2147483648 gives 4294967295.
            If nSubAuthority And &H80000000 Then
                nWorkRelativeIdentifier = nSubAuthority And &H7FFFFFFF
                nWorkRelativeIdentifier = nWorkRelativeIdentifier + 2147483648.0
            End If
            SDDL = SDDL & "-" & LTrim(Str(nWorkRelativeIdentifier))
        Next
        Convert_BIN_To_SDDL = SDDL

    End Function

    Public Function Get_Primary_DCName(ByVal MName As String, ByVal DName As String) As String

        Dim ptrDC(100) As Byte
        Dim s_DC As String

        s_DC = ""

        Return s_DC

    End Function

    ''' <summary>
    ''' Gives the same text as Convert_BIN_To_SDDL, with no lookup and no empty-string path. The
    ''' elements of obj are copied in order into Sid from index 0 whatever obj's lower bound is, and
    ''' more than 513 elements stop with an index error.
    ''' </summary>
    Public Function Convert_ObjectSID_To_SDDL(ByRef obj As Object) As String

        Dim Sid(512) As Byte
        Dim nWorkRelativeIdentifier As Long
        Dim ptrAuthority As Integer
        Dim nAuthority(5) As Byte
        Dim nLoopCounter As Short
        Dim nSubAuthorityCount As Byte
        Dim nSubAuthority As Integer
        Dim SDDL As String
        Dim iCount As Integer
        Dim i As Integer


        iCount = 0
        For i = LBound(obj) To UBound(obj)
            Sid(iCount) = obj(i)
            iCount = iCount + 1
        Next

        ptrAuthority = GetSidIdentifierAuthority(Sid(0))

        CopyByValMemory(nAuthority(0), ptrAuthority, 6)
        SDDL = "S-" & LTrim(Str(Sid(0))) & "-" & LTrim(Str(nAuthority(5)))
        Dim rtn As Integer = GetSidSubAuthorityCount(Sid(0))
        CopyByValMemory(nSubAuthorityCount, rtn, 1)
        For nLoopCounter = 0 To nSubAuthorityCount - 1
            Dim rtn2 As Integer = GetSidSubAuthority(Sid(0), nLoopCounter)
            CopyByValMemory(nSubAuthority, rtn2, Len(nSubAuthority))
            nWorkRelativeIdentifier = nSubAuthority
            If nSubAuthority And &H80000000 Then
                nWorkRelativeIdentifier = nSubAuthority And &H7FFFFFFF
                nWorkRelativeIdentifier = nWorkRelativeIdentifier + 2147483648.0
            End If
            SDDL = SDDL & "-" & LTrim(Str(nWorkRelativeIdentifier))
        Next
        Convert_ObjectSID_To_SDDL = SDDL


    End Function

    ''' <summary>
    ''' Differs from Convert_BIN_To_SDDL only in passing strNTDomain to LookupAccountName as the
    ''' system on which the account is looked up.
    ''' </summary>
    Public Function Local_Convert_BIN_To_SDDL(ByRef strNTDomain As String, ByRef strNTAccount As String) As String

        Dim Sid(512) As Byte
        Dim nWorkRelativeIdentifier As Long
        Dim strReferencedDomainName As String
        Dim iError As Integer
        Dim ptrAuthority As Integer
        Dim nAuthority(5) As Byte
        Dim nLoopCounter As Short
        Dim nSubAuthorityCount As Byte
        Dim nSubAuthority As Integer
        Dim SIZEOF_NULL As Short
        Dim SDDL As String
        SIZEOF_NULL = 1
        strReferencedDomainName = Space(512)
        iError = LookupAccountName(strNTDomain, strNTAccount, Sid(0), 512, strReferencedDomainName, 512, SIZEOF_NULL)
        If iError = 0 Then Return ""
        ptrAuthority = GetSidIdentifierAuthority(Sid(0))
        CopyByValMemory(nAuthority(0), ptrAuthority, 6)
        SDDL = "S-" & LTrim(Str(Sid(0))) & "-" & LTrim(Str(nAuthority(5))) 'S-1-5-21
        Dim rtn As Integer = GetSidSubAuthorityCount(Sid(0))
        CopyByValMemory(nSubAuthorityCount, rtn, 1)
        For nLoopCounter = 0 To nSubAuthorityCount - 1
            Dim rtn2 As Integer = GetSidSubAuthority(Sid(0), nLoopCounter)
            CopyByValMemory(nSubAuthority, rtn2, Len(nSubAuthority))
            nWorkRelativeIdentifier = nSubAuthority

            If nSubAuthority And &H80000000 Then
                nWorkRelativeIdentifier = nSubAuthority And &H7FFFFFFF
                nWorkRelativeIdentifier = nWorkRelativeIdentifier + 2147483648.0
            End If
            SDDL = SDDL & "-" & LTrim(Str(nWorkRelativeIdentifier))
        Next
        Local_Convert_BIN_To_SDDL = SDDL

    End Function
End Module
