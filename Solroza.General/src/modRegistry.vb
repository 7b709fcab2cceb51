Imports Microsoft.Win32

''' <summary>
''' Registry and path helpers of clsFunctions. A root key is the Windows hive number
''' (&amp;H80000001 current user, &amp;H80000002 local machine), the same numbers as RegistryHive.
''' </summary>
Public Module modRegistry
    Public Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    Private Function OpenRoot(ByVal pRootKey As Integer) As RegistryKey
        Return RegistryKey.OpenBaseKey(CType(pRootKey, RegistryHive), RegistryView.Default)
    End Function

    Public Function regDoes_Key_Exist(ByVal pRootKey As Integer, ByVal pKeyName As String) As Boolean
        Using oKey As RegistryKey = OpenRoot(pRootKey).OpenSubKey(pKeyName)
            Return oKey IsNot Nothing
        End Using
    End Function

    Public Sub regCreate_A_Key(ByVal pRootKey As Integer, ByVal pKeyName As String)
        OpenRoot(pRootKey).CreateSubKey(pKeyName).Close()
    End Sub

    Public Sub regCreate_Key_Value(ByVal pRootKey As Integer, ByVal pKeyName As String, ByVal pValueName As String, ByVal pValue As Object)
        Using oKey As RegistryKey = OpenRoot(pRootKey).CreateSubKey(pKeyName)
            oKey.SetValue(pValueName, pValue)
        End Using
    End Sub

    ''' <summary>The text of a fixed-length API buffer, up to its first null character.</summary>
    Public Function StringFromBuffer(ByVal pBuffer As String) As String
        Dim iPos As Integer = InStr(pBuffer, Chr(0))
        If iPos > 0 Then Return Left(pBuffer, iPos - 1)
        Return pBuffer
    End Function

    Public Sub AddDirSep(ByRef pPath As String)
        If Right(pPath, 1) <> "\" Then pPath = pPath & "\"
    End Sub
End Module
