' Provides helpers for one partial class: fixed-width amount and number formatting, licence checks
' that tie a release code to a machine identifier and store it in the registry, key-file checks on
' a drive, string and password encryption through clsCryptoAPI, user-activity detection and
' privileged system shutdown. The licence path runs GenerateReleaseCode, which takes a machine
' identifier from GetHDDSerialNo and a key from GetUniqueBranchKey, and then CompareReleaseCode.
' CompareReleaseCode checks that result against the value CreateReleaseCodeKey wrote under the
' per-product key from GetSoftwareKeyName. Every registry method shares the lngRootKey field, so
' each one sets it before use. The cipher methods set the shared globals g_blnEnhancedProvider and
' g_intHashType before running, and UserIsActive keeps the last cursor position between calls.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class clsFunctions
    ''' <summary>
    ''' Fills a POINTAPI with the cursor's screen coordinates; UserIsActive passes posNew to it on
    ''' each call.
    ''' </summary>
    Private Declare Sub GetCursorPos Lib "user32.dll" (ByRef lpPoint As POINTAPI)

    'This function excutes the Windows API "GetASyncKeyState" - if the function
    'return doesn't equal zero then a key is being pressed - used in UserIsActive
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vkey As Keys) As Integer
    ''' <summary>
    ''' posOld holds the cursor position seen at the last detected movement and persists across
    ''' UserIsActive calls on this instance. It starts at (0,0), so the first call reports activity
    ''' unless the cursor sits at the screen origin.
    ''' </summary>
    Private posOld As POINTAPI, posNew As POINTAPI

    ''' <summary>
    ''' Drive letter, without colon, that CheckCDWithKey trims and turns into the path of sys.utl.
    ''' </summary>
    Private sDriveLtr As String
    ''' <summary>
    ''' Hive handle value handed to the reg* helpers. &amp;H80000002 is HKEY_LOCAL_MACHINE, and
    ''' -2147483647 (&amp;H80000001) is HKEY_CURRENT_USER. Each registry method overwrites this
    ''' before use, so no method may rely on the value another call left behind.
    ''' </summary>
    Private lngRootKey As Integer

    ''' <summary>
    ''' Takes an EShutDownTypes value as uFlags; ShutDownSystem calls it after enabling the shutdown
    ''' privilege on NT-family systems.
    ''' </summary>
    Private Declare Function ExitWindowsEx Lib "user32" (ByVal uFlags As Integer, ByVal dwReserved As Integer) As Integer
    Private Const ENDSESSION_LOGOFF As Integer = &H80000000

    ''' <summary>
    ''' Layout matches the Win32 POINT: two 32-bit integers, x then y; changing their order or type
    ''' breaks marshaling for GetCursorPos.
    ''' </summary>
    Private Structure POINTAPI
        Public x As Integer
        Public y As Integer
    End Structure

    ''' <summary>
    ''' Mirrors the ANSI OSVERSIONINFO; the 128-character fixed string keeps the marshaled size
    ''' equal to what GetVersionExA checks in dwOSVersionInfoSize.
    ''' </summary>
    Private Structure OSVERSIONINFO
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <VBFixedString(128), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)> Public szCSDVersion As String
    End Structure

    ''' <summary>
    ''' Bound to the ANSI entry point to match the ANSI fixed-length string in OSVERSIONINFO.
    ''' </summary>
    Private Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionExA" (ByRef LpVersionInformation As OSVERSIONINFO) As Integer

    ''' <summary>
    ''' Platform identifiers compared with dwPlatformId; IsNT tests only the NT value.
    ''' </summary>
    Private Const VER_PLATFORM_WIN32_NT As Short = 2
    Private Const VER_PLATFORM_WIN32_WINDOWS As Short = 1
    Private Const VER_PLATFORM_WIN32s As Short = 0

    ''' <summary>
    ''' FormatMessage flag bits; WinError combines FROM_SYSTEM with IGNORE_INSERTS so text comes
    ''' from the system message table and insert placeholders are left as they are.
    ''' </summary>
    Private Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Short = &H100
    Private Const FORMAT_MESSAGE_ARGUMENT_ARRAY As Short = &H2000
    Private Const FORMAT_MESSAGE_FROM_HMODULE As Short = &H800
    Private Const FORMAT_MESSAGE_FROM_STRING As Short = &H400
    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Short = &H1000
    Private Const FORMAT_MESSAGE_IGNORE_INSERTS As Short = &H200
    Private Const FORMAT_MESSAGE_MAX_WIDTH_MASK As Short = &HFF

    ''' <summary>
    ''' lpBuffer is a preallocated String the API writes into, and the return value is the count of
    ''' characters written, 0 on failure.
    ''' </summary>
    Private Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" _
    (ByVal dwFlags As Integer, ByRef lpSource As Object, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, _
    ByVal lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer

    Private Const READ_CONTROL As Integer = &H20000

    Private Const STANDARD_RIGHTS_ALL As Integer = &H1F0000
    Private Const STANDARD_RIGHTS_EXECUTE As Integer = (READ_CONTROL)
    Private Const STANDARD_RIGHTS_READ As Integer = (READ_CONTROL)
    Private Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Private Const STANDARD_RIGHTS_WRITE As Integer = (READ_CONTROL)

    ''' <summary>
    ''' Token access bits; NTEnableShutDown opens its token with TOKEN_ADJUST_PRIVILEGES Or
    ''' TOKEN_QUERY, &amp;H20 Or &amp;H8 = &amp;H28.
    ''' </summary>
    Private Const TOKEN_ASSIGN_PRIMARY As Short = &H1
    Private Const TOKEN_DUPLICATE As Short = &H2
    Private Const TOKEN_IMPERSONATE As Short = &H4
    Private Const TOKEN_QUERY As Short = &H8
    Private Const TOKEN_QUERY_SOURCE As Short = &H10
    Private Const TOKEN_ADJUST_PRIVILEGES As Short = &H20
    Private Const TOKEN_ADJUST_GROUPS As Short = &H40
    Private Const TOKEN_ADJUST_DEFAULT As Short = &H80

    Private Const TOKEN_ALL_ACCESS As Boolean = (STANDARD_RIGHTS_REQUIRED Or _
    TOKEN_ASSIGN_PRIMARY Or TOKEN_DUPLICATE Or _
    TOKEN_IMPERSONATE Or TOKEN_QUERY Or _
    TOKEN_QUERY_SOURCE Or TOKEN_ADJUST_PRIVILEGES Or _
    TOKEN_ADJUST_GROUPS Or TOKEN_ADJUST_DEFAULT)

    Private Const TOKEN_READ As Boolean = (STANDARD_RIGHTS_READ Or TOKEN_QUERY)
    Private Const TOKEN_WRITE As Boolean = (STANDARD_RIGHTS_WRITE Or TOKEN_ADJUST_PRIVILEGES Or _
    TOKEN_ADJUST_GROUPS Or TOKEN_ADJUST_DEFAULT)
    Private Const TOKEN_EXECUTE As Integer = (STANDARD_RIGHTS_EXECUTE)

    ''' <summary>
    ''' Returns a pseudo-handle for the current process; NTEnableShutDown passes it to
    ''' OpenProcessToken and does not close it.
    ''' </summary>
    Private Declare Function GetCurrentProcess Lib "kernel32" () As Integer

    ''' <summary>
    ''' The token handle comes back through TokenHandle and must be released with CloseHandle.
    ''' </summary>
    Private Declare Function OpenProcessToken Lib "advapi32.dll" _
    (ByVal ProcessHandle As Integer, _
    ByVal DesiredAccess As Integer, _
    ByRef TokenHandle As Integer) As Integer

    Private Declare Function CloseHandle Lib "kernel32" _
    (ByVal hObject As Integer) As Integer

    Private Declare Function GetTokenInformation Lib "advapi32.dll" _
    (ByVal TokenHandle As Integer, _
    ByRef TokenInformationClass As Short, _
    ByRef TokenInformation As Object, _
    ByVal TokenInformationLength As Integer, _
    ByRef ReturnLength As Integer) As Integer

    ''' <summary>
    ''' Information-class numbers for GetTokenInformation.
    ''' </summary>
    Private Const TokenImpersonationLevel As Short = 9

    Private Const TokenOwner As Short = 4
    Private Const TokenUser As Short = 1
    Private Const TokenPrimaryGroup As Short = 5
    Private Const TokenStatistics As Short = 10
    Private Const TokenType As Short = 8
    Private Const TokenPrivileges As Short = 3
    Private Const TokenSource As Short = 7
    Private Const TokenDefaultDacl As Short = 6
    Private Const TokenGroups As Short = 2

    Private Structure LARGE_INTEGER
        Public LowPart As Integer
        Public HighPart As Integer
    End Structure

    ''' <summary>
    ''' LookupPrivilegeValue fills both 32-bit halves, and NTEnableShutDown copies each half into
    ''' the privilege entry.
    ''' </summary>
    Private Structure LUID
        Public LowPart As Integer
        Public HighPart As Integer
    End Structure

    ''' <summary>
    ''' One privilege: its LUID plus attribute bits such as SE_PRIVILEGE_ENABLED.
    ''' </summary>
    Private Structure LUID_AND_ATTRIBUTES
        Public pLuid As LUID
        Public Attributes As Integer
    End Structure

    ''' <summary>
    ''' Declared with room for exactly one entry, enough for the single shutdown privilege; Len(tkp)
    ''' supplies the buffer length given to AdjustTokenPrivileges.
    ''' </summary>
    Private Structure TOKEN_PRIVILEGES
        Public PrivilegeCount As Integer

        <VBFixedArray(0)> _
            Public Privileges() As LUID_AND_ATTRIBUTES

        ''' <summary>
        ''' A new instance has no Privileges array, so Initialize must run before Privileges(0) is
        ''' touched or the assignment fails.
        ''' </summary>
        Public Sub Initialize()
            ReDim Privileges(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Nonzero return means the call succeeded; NTEnableShutDown treats 0 as failure.
    ''' </summary>
    Private Declare Function AdjustTokenPrivileges Lib "advapi32.dll" _
    (ByVal TokenHandle As Integer, _
    ByVal DisableAllPrivileges As Integer, _
    ByRef NewState As TOKEN_PRIVILEGES, _
    ByVal BufferLength As Integer, _
    ByRef PreviousState As TOKEN_PRIVILEGES, _
    ByRef ReturnLength As Integer) As Integer

    ''' <summary>
    ''' Passing vbNullString as lpSystemName looks the privilege up on the local machine.
    ''' </summary>
    Private Declare Function LookupPrivilegeValue Lib "advapi32.dll" Alias "LookupPrivilegeValueA" _
   (ByVal lpSystemName As String, ByVal lpName As String, _
   ByRef lpLuid As LUID) As Integer
    ''' <summary>
    ''' Privilege name and enabled-attribute bit that NTEnableShutDown requests for this process.
    ''' </summary>
    Private Const SE_SHUTDOWN_NAME As String = "SeShutdownPrivilege"
    Private Const SE_PRIVILEGE_ENABLED As Short = &H2

    ''' <summary>
    ''' Drive positions, in the order GenerateReleaseCode tries them when asking GetHDDSerialNo for
    ''' an identifier.
    ''' </summary>
    Public Enum eDriveType
        PRIMARY_MASTER = 0
        PRIMARY_SLAVE
        SECONDARY_MASTER
        SECONDARY_SLAVE
    End Enum
    ''' <summary>
    ''' Product identifiers. The first is 1 and each following member adds one, so inserting or
    ''' reordering members changes the numbers already stored or passed around. The same ID picks
    ''' the XOR key in EncryptString, the cipher key in GetEncryptionKey and the registry path in
    ''' GetSoftwareKeyName. An ID missing from one of those Select blocks falls back to that
    ''' method's default.
    ''' </summary>
    Public Enum eSoftware
        swWinBanker = 1
        swABB
        swCBS
        swISO_QCS
        swForex
        swWinBankerDB
        swShare
        swPayRoll
        swATM
        swKnowledgeBanking
        swMobileBanking
        swNonMIS
        swDPBackOffice
        swStationary
        swEBanking
        swGLConsole
        swFixedAssets
        swMIS
        swReconsilation
        swInwardOutward
        swCRM
        swALMReports
        swCallCentre
        swInvestmentBanking
        swTeleBanking
        swDataRepository
        swDataRepositoryClient
        swDCBMIS
        swDebitCardInterface
        swATMInterface
        swCivik
        swE_Governance
        swE_Clinic
        swHMS
        swHRMS
        swOPUS
        swNodal
        swCAMS
        swSuitFile
        swInwardOutword
        swDealingRoom
        swTouchScreen
        swFAS
        swPGR
        swFTS
        swHelpLine
        sweRajaya
        swERP
        swTourism
        swLPS
        swUniversity
        swHRSuite
        swAdminSuite
        swInventory
        swLibrary
        swRTI
        swMFIN
        General ' named by bIBUserMaster; GetEncryptionKey gives it the default key
    End Enum
    ''' <summary>
    ''' Base for the error numbers raised by the shutdown code; offsets +3 to +7 tell which step
    ''' failed.
    ''' </summary>
    Enum EShutDownErrorBaseConstant
        eeSSDErrorBase = vbObjectError + &H628
    End Enum
    ''' <summary>
    ''' Values go straight to ExitWindowsEx as uFlags, and _First and _Last bound the range
    ''' ShutDownSystem tests. Force variants add 4 to the base action: EWX_SHUTDOWN 1 Or 4 gives
    ''' EWX_FORCESHUTDOWN 5, and EWX_REBOOT 2 Or 4 gives EWX_FORCEREBOOT 6.
    ''' </summary>
    Enum EShutDownTypes
        _First = EWX_LOGOFF
        EWX_LOGOFF = 0
        EWX_SHUTDOWN = 1
        EWX_REBOOT = 2
        EWX_FORCELOGOFF = 4
        EWX_FORCESHUTDOWN = 5
        EWX_FORCEREBOOT = 6
        EWX_POWEROFF = 8
        EWX_FORCEIFHUNG = 10
        _Last = 31&
    End Enum

    ''' <summary>
    ''' XORs each character with a repeating per-product key chosen below. Because XOR undoes
    ''' itself, passing the output back in with the same pSoftware restores the input, and the
    ''' key-file checks decode sys.utl this way. Product IDs not listed keep the key set at
    ''' declaration. An empty pString comes back empty, and output may contain control characters.
    ''' </summary>
    Public Function EncryptString(ByVal pString As String, ByVal pSoftware As eSoftware) As String

        Dim Key As String = "VBCSVSTL"
        Dim EncryptChar As String
        Dim KeyLength As Short
        Dim cnt As Short
        Dim RetVal As String

        Select Case pSoftware

            Case eSoftware.swWinBanker, eSoftware.swWinBankerDB
                Key = "VBCSVSTL"
            Case eSoftware.swABB
                Key = "VBCSVSTL" 'Same as winbanker
            Case eSoftware.swCBS
                Key = "VBCSVSTL" 'Same as winbanker
            Case eSoftware.swISO_QCS
                Key = "ISO_QCS"
            Case eSoftware.swForex
                Key = "FOREX"
            Case eSoftware.swShare
                Key = "VSTLSHARE"
            Case eSoftware.swPayRoll
                Key = "VSTLPAYROLL"
            Case eSoftware.swDCBMIS
                Key = "VSTLDCBMIS"
            Case eSoftware.swMIS
                Key = "VSTLDCBMIS"
            Case eSoftware.swInvestmentBanking
                Key = "VSTLINVESTMENTBANKING"
            Case eSoftware.swFixedAssets
                Key = "VSTLFIXEDASSETS"
            Case eSoftware.swGLConsole
                Key = "VSTLGLCONSOLE"
            Case eSoftware.swReconsilation
                Key = "VSTLRECONSILATION"
            Case eSoftware.swStationary
                Key = "VSTLSTATIONARY"
            Case eSoftware.swDataRepository, eSoftware.swDataRepositoryClient
                Key = "MIS"
            Case eSoftware.swCivik
                Key = "VSTLCIVIK"
            Case eSoftware.swE_Governance
                Key = "VSTLEGOV"
            Case eSoftware.swE_Clinic
                Key = "VSTLECLINIC"
            Case eSoftware.swHMS
                Key = "VSTLHMS"
            Case eSoftware.swHRMS
                Key = "VSTLHRMS"
            Case eSoftware.swOPUS
                Key = "VSTLOPUS"
            Case eSoftware.swNodal
                Key = "VSTLNODAL"
            Case eSoftware.swCAMS
                Key = "VSTLCAMS"
            Case eSoftware.swSuitFile
                Key = "VSTLSUITFILES"
            Case eSoftware.swInwardOutward
                Key = "VSTLINWARDOUTWARD"
            Case eSoftware.swDealingRoom
                Key = "VSTLDEALINGROOM"
            Case eSoftware.swTouchScreen
                Key = "VSTLTOUCHSCR"
            Case eSoftware.swEBanking
                Key = "VSTLEBANKING"
            Case eSoftware.swFAS
                Key = "VSTLFAS"
            Case eSoftware.swMobileBanking
                Key = "VSTLMOBILE"
            Case eSoftware.swTeleBanking
                Key = "VSTLTELEBANKING"
            Case eSoftware.swDebitCardInterface, eSoftware.swATMInterface
                Key = "VSTLATMINTERFACE"
            Case eSoftware.swFTS
                Key = "VSTLFTS"
            Case eSoftware.swHelpLine
                Key = "VSTLHELPLINE"
            Case eSoftware.swPGR
                Key = "VSTLPGR"
            Case eSoftware.swKnowledgeBanking
                Key = "VSTLKNOWBANK"
            Case eSoftware.sweRajaya
                Key = "VSTLERAJYA"

        End Select

        ' KeyLength drives the cyclic index below.
        KeyLength = Len(Key)
        For cnt = 1 To Len(pString)
            ' Picks the key character with a 1-based index of cnt Mod KeyLength. When that index
            ' is 0, CType(True, Short) is -1, so the index becomes KeyLength. For KeyLength 8: cnt
            ' 7 gives 7, cnt 8 gives 0 - 8*(-1) = 8, and cnt 9 gives 1. EncryptChar holds the
            ' character code as a String and is converted back to a number for Xor under Option
            ' Strict Off.
            EncryptChar = Asc(Mid(Key, (cnt Mod KeyLength) - (KeyLength * CType(cnt Mod KeyLength = 0, Short)), 1))
            ' The Mid statement replaces one character in place on the ByVal copy, so the caller's
            ' string is untouched.
            Mid(pString, cnt, 1) = Chr(Asc(Mid(pString, cnt, 1)) Xor EncryptChar)
        Next

        RetVal = pString

        Return RetVal
    End Function

    ''' <summary>
    ''' Right-aligns a decimal with two places in a field of ln characters. The mask is the
    ''' rightmost ln characters of a 21-character pattern. The absolute value is formatted, "-" is
    ''' prefixed by hand, then the result is left-padded with spaces and cut to ln. Example: ln 10
    ''' and -1234.5 gives "1234.50", then "-1234.50", then "  -1234.50". Wider values lose their
    ''' leading characters: ln 6 and 123456.78 gives "456.78".
    ''' </summary>
    Public Function Amount2String(ByVal Amtt As Decimal, ByVal ln As Short) As String
        On Error GoTo AmtError
        Dim AmtStr As String
        AmtStr = VB6.Format(System.Math.Abs(Amtt), Microsoft.VisualBasic.Right("#################0.00", ln))
        If Amtt < 0 Then AmtStr = "-" & AmtStr
        Amount2String = Microsoft.VisualBasic.Right(Space(ln) & AmtStr, ln)
        On Error GoTo 0
        Exit Function

AmtError:
        ' Re-raises with the same number, source and description, so callers see the original
        ' error.
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    ''' <summary>
    ''' Same as Amount2String but inserts commas in the integer part before padding. j counts
    ''' characters kept right of the comma: it starts at 6 ("ddd.dd") and grows by 3, while i grows
    ''' by 1 per inserted comma. After the first group of three, later groups hold two digits.
    ''' Example: 1234567.89 becomes "1234,567.89" and then "12,34,567.89". Commas count toward ln,
    ''' so large values are cut sooner.
    ''' </summary>
    Public Function Amount2StringWithComma(ByVal Amtt As Decimal, ByVal ln As Short) As String
        On Error GoTo AmtError
        Dim AmtStr As String
        ' i and j are Object, so the comparisons and arithmetic in the loop are late-bound under
        ' Option Strict Off.
        Dim i As Object
        Dim j As Object
        AmtStr = VB6.Format(System.Math.Abs(Amtt), Microsoft.VisualBasic.Right("#################0.00", ln))
        i = Microsoft.VisualBasic.Len(AmtStr)
        j = 6
        Do While j < i
            ' Left(i - j) is everything before the insertion point and Right(j) the part kept
            ' after it; i stays the current length once the comma is added.
            AmtStr = Microsoft.VisualBasic.Left(AmtStr, i - j) & "," & Microsoft.VisualBasic.Right(AmtStr, j)
            i = i + 1
            j = j + 3
        Loop
        If Amtt < 0 Then AmtStr = "-" & AmtStr
        Amount2StringWithComma = Microsoft.VisualBasic.Right(Space(ln) & AmtStr, ln)
        On Error GoTo 0
        Exit Function

AmtError:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    ''' <summary>
    ''' Whole-number version of Amount2String: the "0" mask rounds away any fraction, "-" is
    ''' prefixed, and the result is right-aligned to ln. Unlike its siblings, an error shows a
    ''' message box and returns Nothing instead of raising. The return type is Object holding a
    ''' String.
    ''' </summary>
    Public Function Number2String(ByVal Amtt As Decimal, ByVal ln As Short) As Object
        On Error GoTo AmtError
        Dim AmtStr As String
        AmtStr = VB6.Format(System.Math.Abs(Amtt), Microsoft.VisualBasic.Right("################0", ln))
        If Amtt < 0 Then AmtStr = "-" & AmtStr
        Number2String = Microsoft.VisualBasic.Right(Space(ln) & AmtStr, ln)
        On Error GoTo 0
        Exit Function

AmtError:
        MsgBox(Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Error")
        Exit Function
    End Function
    ''' <summary>
    ''' Whole-number version of Amount2StringWithComma, with j starting at 3 because no decimals
    ''' follow. Example: 1234567 becomes "1234,567" and then "12,34,567", with the same
    ''' three-then-two grouping.
    ''' </summary>
    Public Function Number2StringWithComma(ByVal Amtt As Decimal, ByVal ln As Short) As Object
        On Error GoTo AmtError
        Dim AmtStr As String
        Dim i As Object
        Dim j As Object
        AmtStr = VB6.Format(System.Math.Abs(Amtt), Microsoft.VisualBasic.Right("################0", ln))
        i = Microsoft.VisualBasic.Len(AmtStr)
        j = 3
        Do While j < i
            AmtStr = Microsoft.VisualBasic.Left(AmtStr, i - j) & "," & Microsoft.VisualBasic.Right(AmtStr, j)
            i = i + 1
            j = j + 3
        Loop
        If Amtt < 0 Then AmtStr = "-" & AmtStr
        Number2StringWithComma = Microsoft.VisualBasic.Right(Space(ln) & AmtStr, ln)
        On Error GoTo 0
        Exit Function

AmtError:
        Err.Raise(Err.Number, Err.Source, Err.Description)
        Exit Function
    End Function
    ''' <summary>
    ''' Calls COwnerRegistration.GenerateKey, branch name first and bank code second, only when
    ''' pValidityCode equals a fixed gate value; any other value returns "". GenerateReleaseCode and
    ''' both key-file checks pass that value themselves.
    ''' </summary>
    Public Function GetUniqueBranchKey(ByVal pBankCode As String, ByVal pBranchName As String, ByVal pValidityCode As Integer) As String
        Dim oOwner As New COwnerRegistration
        If pValidityCode = 875632327 Then
            GetUniqueBranchKey = oOwner.GenerateKey(pBranchName, pBankCode)
        Else 'If the pValidityCode is not the base pass, then DO NOT generate keys.
            GetUniqueBranchKey = ""
        End If
        oOwner = Nothing
    End Function
    ''' <summary>
    ''' Builds a machine identifier from the Windows ProductID value under HKLM. Any error, such as
    ''' OpenSubKey returning Nothing for a missing key, jumps to the label at the end and leaves the
    ''' result "".
    ''' </summary>
    Public Function GetHDDSerialNo(Optional ByVal pDriveType As eDriveType = eDriveType.PRIMARY_MASTER) As String
        GetHDDSerialNo = ""
        On Error GoTo ErrorHandel
        lngRootKey = &H80000002
        Dim s As Object
        s = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion").GetValue("ProductID")
        ' GetHDDSerialNo still holds "" here, so the result is the product ID with a trailing
        ' dash. If the value is absent, s is Nothing and the result is just "-".
        GetHDDSerialNo = s & "-" & GetHDDSerialNo

ErrorHandel:
    End Function
    Public Function CheckCD(ByVal pSoftwareID As eSoftware, ByRef rpErrorStr As String, Optional ByVal pNetworkPath As String = "") As Boolean
    End Function
    ''' <summary>
    ''' Checks a key file on the drive in sDriveLtr. The expected key is built from the branch name
    ''' with the fixed bank code "UTILITY". sys.utl is read whole, XOR-decoded with pSoftwareID's
    ''' key and compared trimmed and upper-cased. Returns True only when CheckCD passes, the file
    ''' exists and the keys match. A mismatch sets rpErrorStr to code 420, a missing file to 1001.
    ''' </summary>
    Public Function CheckCDWithKey(ByVal pBankCode As String, ByVal pBranchName As String, ByVal pSoftwareID As eSoftware, ByRef rpErrorStr As String) As Boolean
        Dim LANVOVEXPath As Object
        Dim VSTLHDDKEY As String
        Dim MasterKey As String
        On Error GoTo CheckErr
        VSTLHDDKEY = GetUniqueBranchKey("UTILITY", pBranchName, 875632327)

        ' A False from CheckCD skips everything and returns False, leaving rpErrorStr as CheckCD
        ' set it.
        If CheckCD(pSoftwareID, rpErrorStr) = True Then
            LANVOVEXPath = Trim(sDriveLtr) & ":\sys.utl"
            If Dir(LANVOVEXPath) <> "" Then
                ' Uses the fixed file number 1, so a file already open under number 1 elsewhere
                ' collides; the error handler closes the same number.
                FileOpen(1, LANVOVEXPath, OpenMode.Binary)
                ' The buffer is sized to the file length so FileGet reads the whole file into one
                ' string.
                MasterKey = Space(LOF(1))
                FileGet(1, MasterKey)
                FileClose(1)
                MasterKey = EncryptString(MasterKey, pSoftwareID)
                ' Trim and UCase make the match ignore surrounding spaces, such as a trailing
                ' newline in the file, and letter case.
                If Trim(UCase(VSTLHDDKEY)) <> Trim(UCase(MasterKey)) Then
                    rpErrorStr = 420 & vbNewLine & "Invalid CD in drive"
                    Exit Function
                End If
            Else
                rpErrorStr = 1001 & vbNewLine & "Invalid CD in drive"
                Exit Function
            End If
            CheckCDWithKey = True
            Exit Function
        End If
        Exit Function

' Any runtime error shows a generic box, closes file 1 and returns False with the error
' description in rpErrorStr.
CheckErr:
        MsgBox("CheckCD Error")
        FileClose(1)
        If Err.Number <> 0 Then
            rpErrorStr = Err.Description
            Exit Function
        End If
    End Function
    Public Function GetApplicationCheckSum(ByVal pVal1 As Integer, ByVal pVal2 As Integer, ByVal pVal3 As Integer, ByVal pVal4 As Integer) As Integer
        '*****************************************
        'This function takes 4 parameters formed from the drive letter and uses the
        'following formula to created the checksum.
        '*****************************************
        On Error GoTo SumErr
        ' Computes 2*p1 + p2/2 + (p3 + p1/2) + (p4 + p2/2). Here / is floating division and CInt
        ' rounds half to even. For (4,2,6,8): 8 + 1 + 8 + 9 = 26. For (1,1,0,0): 2 + 0.5 + 0.5 +
        ' 0.5 = 3.5, which becomes 4. An overflow is caught, and the function returns 0.
        GetApplicationCheckSum = CInt(pVal1 * 2 + pVal2 / 2 + (pVal3 + pVal1 / 2) + (pVal4 + pVal2 / 2))
L0:
        Exit Function

SumErr:
        ' Resume clears the error and continues at L0, so the function exits normally with no
        ' value assigned.
        Resume L0

    End Function
    ''' <summary>
    ''' When the validity code matches, passes pValue as the bank-code argument and a machine
    ''' identifier as the branch-name argument to GetUniqueBranchKey; otherwise returns "". The
    ''' identifier is the caller's pHardDiskSrno, or else comes from GetHDDSerialNo.
    ''' CompareReleaseCode relies on this method regenerating the code for the same pValue and
    ''' machine.
    ''' </summary>
    Public Function GenerateReleaseCode(ByVal pValue As String, ByVal pValidityCode As Integer, Optional ByRef pHardDiskSrno As Object = Nothing) As String
        Dim pHardDisk As String

        ' These placeholder strings mean no usable identifier; any other result, including "",
        ' stops the fallback.
        Dim strNotPresent As String
        strNotPresent = "[Not present]"
        Dim strATAPIdrive As String
        strATAPIdrive = "[ATAPI drive - info not available]"

        If pValidityCode <> 875632327 Then
            GenerateReleaseCode = ""
        Else
            ' Tries primary master, primary slave, secondary master and secondary slave in that
            ' order, stopping at the first result that is not a placeholder.
            If IsNothing(pHardDiskSrno) Then
                pHardDisk = GetHDDSerialNo(eDriveType.PRIMARY_MASTER)
                If pHardDisk = strNotPresent Or pHardDisk = strATAPIdrive Then
                    pHardDisk = GetHDDSerialNo(eDriveType.PRIMARY_SLAVE)
                    If pHardDisk = strNotPresent Or pHardDisk = strATAPIdrive Then
                        pHardDisk = GetHDDSerialNo(eDriveType.SECONDARY_MASTER)
                        If pHardDisk = strNotPresent Or pHardDisk = strATAPIdrive Then
                            pHardDisk = GetHDDSerialNo(eDriveType.SECONDARY_SLAVE)
                        End If
                    End If
                End If
            Else
                ' A caller-supplied identifier lets a code be produced for another machine; the
                ' Object is converted to String implicitly.
                pHardDisk = pHardDiskSrno
            End If
            GenerateReleaseCode = GetUniqueBranchKey(pValue, pHardDisk, 875632327)
        End If
    End Function
    ''' <summary>
    ''' Ensures the vendor root key exists under HKLM, seeding a Registration subkey with default
    ''' bank and branch names the first time. Returns True when done; any error jumps past Return,
    ''' so the result is False. Only the root key's existence is tested, so a root without
    ''' Registration is left as it is.
    ''' </summary>
    Private Function LANVOVEXRegistryKeyExists() As Boolean
        'If the required registry keys does not exists then
        'this will create them
        On Error GoTo LANVOVEXRegey
        lngRootKey = &H80000002

        If Not regDoes_Key_Exist(lngRootKey, "Software\Solroza") Then
            regCreate_A_Key(lngRootKey, "Software\Solroza")
            regCreate_A_Key(lngRootKey, "Software\Solroza\Registration")
            regCreate_Key_Value(lngRootKey, "Software\Solroza\Registration", "BankName", "The ABC Bank Limited")
            regCreate_Key_Value(lngRootKey, "Software\Solroza\Registration", "BranchName", "Satellite Branch")
        End If
        Return True
LANVOVEXRegey:
    End Function
    ''' <summary>
    ''' Ensures the product's key from GetSoftwareKeyName exists, creating it after the root is
    ''' ensured. Returns False if root setup fails or a registry error occurs.
    ''' </summary>
    Private Function SoftwareKeyExists(ByVal pSoftwareID As clsFunctions.eSoftware) As Boolean
        Dim RegSoftKeyName As String
        On Error GoTo SftRegErr
        lngRootKey = &H80000002
        If LANVOVEXRegistryKeyExists() = False Then Exit Function
        RegSoftKeyName = GetSoftwareKeyName(pSoftwareID)
        If Not regDoes_Key_Exist(lngRootKey, RegSoftKeyName) Then
            regCreate_A_Key(lngRootKey, RegSoftKeyName)
        End If

        Return True
SftRegErr:
    End Function
    ''' <summary>
    ''' Stores pReleaseCode as the "ReleaseCode" value under the product's key in HKLM after
    ''' ensuring both keys exist. Writing to HKLM normally needs administrative rights. If a helper
    ''' raises, control reaches the label and the function returns False.
    ''' </summary>
    Public Function CreateReleaseCodeKey(ByVal pSoftwareID As clsFunctions.eSoftware, ByVal pReleaseCode As String) As Boolean
        Dim RegSoftKeyName As String
        On Error GoTo RelCodeErr

        lngRootKey = &H80000002

        If LANVOVEXRegistryKeyExists() = False Then Exit Function
        If SoftwareKeyExists(pSoftwareID) = False Then Exit Function

        RegSoftKeyName = GetSoftwareKeyName(pSoftwareID)
        regCreate_Key_Value(lngRootKey, RegSoftKeyName, "ReleaseCode", pReleaseCode)

        Return True
RelCodeErr:
    End Function
    ''' <summary>
    ''' Reads back the value CreateReleaseCodeKey stored. If the key exists but the value does not,
    ''' GetValue returns Nothing. Any exception, including OpenSubKey returning Nothing for a
    ''' missing key, is swallowed, and RelCode keeps what it held.
    ''' </summary>
    Private Function GetReleaseCode(ByVal pSoftwareID As eSoftware) As Object
        Dim RelCode As Object
        Dim RegSoftKeyName As String

        RelCode = String.Empty
        Try
            lngRootKey = &H80000002

            ' Exit Try jumps past End Try, so RelCode stays String.Empty.
            If LANVOVEXRegistryKeyExists() = False Then Exit Try
            If SoftwareKeyExists(pSoftwareID) = False Then Exit Try

            RegSoftKeyName = GetSoftwareKeyName(pSoftwareID)
            RelCode = Registry.LocalMachine.OpenSubKey(RegSoftKeyName).GetValue("ReleaseCode")

        Catch ex As Exception

        End Try
        Return RelCode
    End Function
    ''' <summary>
    ''' Regenerates the release code for pValue on this machine and compares it with pRelCode, or
    ''' with the stored registry value when pRelCode is blank. Any runtime error returns False.
    ''' </summary>
    Public Function CompareReleaseCode(ByVal pSoftwareID As clsFunctions.eSoftware, ByVal pValue As String, Optional ByVal pRelCode As String = "") As Boolean
        On Error GoTo RelCodeErr
        Dim SoftRelCode As String
        Dim GenRelCode As String

        ' The gate value is passed here, so the regenerated code is never "" just because of a
        ' failed gate.
        GenRelCode = GenerateReleaseCode(pValue, 875632327)
        If pRelCode = "" Then
            SoftRelCode = GetReleaseCode(pSoftwareID)
        Else
            SoftRelCode = pRelCode
        End If
        If GenRelCode = SoftRelCode Then
            Return True
        Else
            Return False
        End If

RelCodeErr:
    End Function
    ''' <summary>
    ''' Maps a product to its registry path under the vendor root in HKLM. Some IDs share a path
    ''' (swDataRepository with swDataRepositoryClient, swDebitCardInterface with swATMInterface), so
    ''' they share one stored release code. Unlisted IDs such as swISO_QCS, swATM or General get "".
    ''' </summary>
    Private Function GetSoftwareKeyName(ByVal pSoftwareID As eSoftware) As String
        On Error GoTo SftwareKeyErr
        Select Case pSoftwareID
            Case eSoftware.swWinBanker
                GetSoftwareKeyName = "Software\Solroza\WinBanker"
            Case eSoftware.swCBS
                GetSoftwareKeyName = "Software\Solroza\CBS"
            Case eSoftware.swForex
                GetSoftwareKeyName = "Software\Solroza\Forex"
            Case eSoftware.swABB
                GetSoftwareKeyName = "Software\Solroza\ABB"
            Case eSoftware.swWinBankerDB
                GetSoftwareKeyName = "Software\Solroza\WinBankerDB"
            Case eSoftware.swShare
                GetSoftwareKeyName = "Software\Solroza\Share"
            Case eSoftware.swPayRoll
                GetSoftwareKeyName = "Software\Solroza\Payroll"
            Case eSoftware.swDCBMIS
                GetSoftwareKeyName = "Software\Solroza\DCBMIS"
            Case eSoftware.swMIS
                GetSoftwareKeyName = "Software\Solroza\MIS"
            Case eSoftware.swInvestmentBanking
                GetSoftwareKeyName = "Software\Solroza\InvestmentBanking"
            Case eSoftware.swFixedAssets
                GetSoftwareKeyName = "Software\Solroza\FixedAssets"
            Case eSoftware.swGLConsole
                GetSoftwareKeyName = "Software\Solroza\GLCONSOLE"
            Case eSoftware.swReconsilation
                GetSoftwareKeyName = "Software\Solroza\Reconsilation"
            Case eSoftware.swStationary
                GetSoftwareKeyName = "Software\Solroza\Stationary"
            Case eSoftware.swCivik
                GetSoftwareKeyName = "Software\Solroza\Civik"
            Case eSoftware.swE_Governance
                GetSoftwareKeyName = "Software\Solroza\eGovernance"
            Case eSoftware.swE_Clinic
                GetSoftwareKeyName = "Software\Solroza\eClinic"
            Case eSoftware.swHMS
                GetSoftwareKeyName = "Software\Solroza\HMS"
            Case eSoftware.swHRMS
                GetSoftwareKeyName = "Software\Solroza\HRMS"
            Case eSoftware.swOPUS
                GetSoftwareKeyName = "Software\Solroza\OPUS"
            Case eSoftware.swNodal
                GetSoftwareKeyName = "Software\Solroza\Nodal"
            Case eSoftware.swCAMS
                GetSoftwareKeyName = "Software\Solroza\CAMS"
            Case eSoftware.swSuitFile
                GetSoftwareKeyName = "Software\Solroza\SuitFiles"
            Case eSoftware.swInwardOutward
                GetSoftwareKeyName = "Software\Solroza\InOut"
            Case eSoftware.swDealingRoom
                GetSoftwareKeyName = "Software\Solroza\DealingRoom"
            Case eSoftware.swTouchScreen
                GetSoftwareKeyName = "Software\Solroza\TouchScreen"
            Case eSoftware.swEBanking
                GetSoftwareKeyName = "Software\Solroza\eBanking"
            Case eSoftware.swFAS
                GetSoftwareKeyName = "Software\Solroza\FAS"
            Case eSoftware.swDataRepository, eSoftware.swDataRepositoryClient
                GetSoftwareKeyName = "Software\Solroza\DataRepository"
            Case eSoftware.swMobileBanking
                GetSoftwareKeyName = "Software\Solroza\MobileBanking"
            Case eSoftware.swTeleBanking
                GetSoftwareKeyName = "Software\Solroza\TeleBanking"
            Case eSoftware.swDebitCardInterface, eSoftware.swATMInterface
                GetSoftwareKeyName = "Software\Solroza\ATM"
            Case eSoftware.swFTS
                GetSoftwareKeyName = "Software\Solroza\FTS"
            Case eSoftware.swHelpLine
                GetSoftwareKeyName = "Software\Solroza\HelpLine"
            Case eSoftware.swPGR
                GetSoftwareKeyName = "Software\Solroza\PGR"
            Case eSoftware.swKnowledgeBanking
                GetSoftwareKeyName = "Software\Solroza\KnowBank"
            Case eSoftware.sweRajaya
                GetSoftwareKeyName = "Software\Solroza\eRajaya"
            Case Else
                GetSoftwareKeyName = ""
        End Select

        Exit Function
SftwareKeyErr:
    End Function
    ''' <summary>
    ''' Asks Windows for the system directory in a 255-space buffer and treats a nonzero return as
    ''' success. StringFromBuffer then extracts the text, and AddDirSep adds the trailing separator.
    ''' On failure nothing is assigned and the result is Nothing.
    ''' </summary>
    Public Function GetWindowsSysDir() As String
        Dim SysDir As String

        SysDir = Space(255) ' Create a buffer
        If GetSystemDirectory(SysDir, 255) Then ' Get sys dir
            GetWindowsSysDir = StringFromBuffer(SysDir)
            AddDirSep(GetWindowsSysDir) ' Add trailing \ if not present.
        End If
    End Function
    ''' <summary>
    ''' Turns a Win32 error code into system message text in a 255-character buffer, keeping only
    ''' the Length characters FormatMessage reports. If the lookup fails, Length is 0 and the result
    ''' is Nothing, so callers' messages end in empty brackets.
    ''' </summary>
    Private Function WinError(ByVal lLastDLLError As Integer) As String
        Dim sSave As String
        Dim Length As Integer
        Dim flags As Integer

        sSave = Space(255)
        flags = FORMAT_MESSAGE_FROM_SYSTEM Or FORMAT_MESSAGE_IGNORE_INSERTS

        Length = FormatMessage(flags, 0, lLastDLLError, 0, sSave, Len(sSave), 0)
        If Length Then
            WinError = Left(sSave, Length)
        End If
    End Function
    ''' <summary>
    ''' Reports whether the OS is NT-family. Static locals keep the answer, so GetVersionEx runs
    ''' once per instance after a success. sIsNTQ is set only on success, so a failed query returns
    ''' False now and is retried on the next call.
    ''' </summary>
    Private Function IsNT() As Boolean
        Static sIsNTQ As Boolean
        Static sIsNT As Boolean
        Dim OSV As OSVERSIONINFO

        If Not sIsNTQ Then
            ' GetVersionEx requires the size field to hold the structure's size before the call,
            ' or it fails.
            OSV.dwOSVersionInfoSize = Len(OSV)
            If GetVersionEx(OSV) Then
                sIsNT = (OSV.dwPlatformId = VER_PLATFORM_WIN32_NT)
                sIsNTQ = True
            End If
        End If
        IsNT = sIsNT
    End Function

    ''' <summary>
    ''' Enables the shutdown privilege in this process's token in four steps: look up the
    ''' privilege's LUID, open the token for adjust and query, fill a one-entry TOKEN_PRIVILEGES
    ''' marked enabled, then submit it. Returns True on success. Each failing step raises its own
    ''' number (base+4 lookup, +5 process, +6 token or adjust) with system text, so the normal flow
    ''' never returns False.
    ''' </summary>
    Private Function NTEnableShutDown(ByRef sMsg As String) As Boolean
        Dim hdlProcessHandle As Integer
        Dim hdlTokenHandle As Integer
        Dim tmpLuid As LUID
        Dim tkp As TOKEN_PRIVILEGES
        Dim tkpNewButIgnored As TOKEN_PRIVILEGES
        Dim lBufferNeeded As Integer
        Dim lng_Ret As Integer
        Dim sErr As String

        ' A nonzero result means tmpLuid now holds the privilege's identifier.
        lng_Ret = LookupPrivilegeValue(vbNullString, SE_SHUTDOWN_NAME, tmpLuid)
        'OK, I got the privilege value, now, can I actually adjust it?
        If lng_Ret <> 0 Then
            hdlProcessHandle = GetCurrentProcess()
            If hdlProcessHandle <> 0 Then
                ' Requests only the two rights this method needs: adjusting privileges and
                ' querying.
                lng_Ret = OpenProcessToken(hdlProcessHandle, (TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY), hdlTokenHandle)
                If lng_Ret <> 0 Then
                    tkp.Initialize()
                    tkp.PrivilegeCount = 1   '  One privilege to set
                    tkp.Privileges(0).Attributes = SE_PRIVILEGE_ENABLED
                    tkp.Privileges(0).pLuid.HighPart = tmpLuid.HighPart
                    tkp.Privileges(0).pLuid.LowPart = tmpLuid.LowPart
                    'Enable the shutdown privilege in the access token of this process.
                    lng_Ret = AdjustTokenPrivileges(CInt(hdlTokenHandle), False, tkp, Len(tkp), tkpNewButIgnored, lBufferNeeded)
                    If lng_Ret <> 0 Then
                        NTEnableShutDown = True
                    Else
                        ' LastDllError is read before CloseHandle, because the next API call can
                        ' replace the recorded error.
                        sErr = WinError(Err.LastDllError)
                        CloseHandle(CInt(hdlTokenHandle))
                        ' The token is closed before raising, since raising leaves the method and
                        ' skips the CloseHandle below.
                        Err.Raise(vbObjectError Or CInt(EShutDownErrorBaseConstant.eeSSDErrorBase + 6), (VB6.GetEXEName() & ".mShutDown"), "Can't enable shutdown: You do not have the privileges to shutdown this system. [" & sErr & "]")
                    End If
                    'Don't leak token handles
                    CloseHandle(CInt(hdlTokenHandle))
                Else
                    Err.Raise(vbObjectError Or CInt(EShutDownErrorBaseConstant.eeSSDErrorBase + 6), (VB6.GetEXEName() & ".mShutDown"), "Can't enable shutdown: You do not have the privileges to shutdown this system. [" & WinError(Err.LastDllError) & "]")
                End If
            Else
                Err.Raise(vbObjectError Or CInt(EShutDownErrorBaseConstant.eeSSDErrorBase + 5), (VB6.GetEXEName() & ".mShutDown"), "Can't enable shutdown: Can't determine the current process. [" & WinError(Err.LastDllError) & "]")
            End If
        Else
            Err.Raise(vbObjectError Or CInt(EShutDownErrorBaseConstant.eeSSDErrorBase + 4), (VB6.GetEXEName() & ".mShutDown"), "Can't enable shutdown: Can't find the SE_SHUTDOWN_NAME" _
             & " privilege value. [" & WinError(Err.LastDllError) & "]")
        End If
    End Function
    ''' <summary>
    ''' Shuts down, reboots or logs off according to eType. On NT-family systems the shutdown
    ''' privilege is enabled first, and NTEnableShutDown's errors reach the caller. ExitWindowsEx
    ''' returning 0 raises base+3 with system text. True means the request was accepted, since
    ''' ExitWindowsEx returns after starting the operation.
    ''' </summary>
    Public Function ShutDownSystem(Optional ByVal eType As EShutDownTypes = EShutDownTypes.EWX_SHUTDOWN) As Boolean
        Dim RetVal As Integer
        Dim sMsg As String

        If eType < EShutDownTypes._First And eType > EShutDownTypes._Last Then
            Err.Raise(vbObjectError Or CInt(EShutDownErrorBaseConstant.eeSSDErrorBase + 7), (VB6.GetEXEName() & ".mShutDown"), "Invalid parameter to ShutdownSystem: " & eType, vbInformation)
        Else
            If IsNT() Then
                If NTEnableShutDown(sMsg) = 0 Then Exit Function
            End If
            ' &HFFFFFFFF goes in the dwReserved argument.
            RetVal = ExitWindowsEx(eType, &HFFFFFFFF)
            If RetVal = 0 Then
                Err.Raise(vbObjectError Or CInt(EShutDownErrorBaseConstant.eeSSDErrorBase + 3), (VB6.GetEXEName() & ".mShutDown"), "ShutdownSystem failed: " & WinError(Err.LastDllError))
            Else
                ShutDownSystem = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Registers pProgram under the HKLM Run key with the value name pKeyName, so Windows starts it
    ''' at logon for every user; reusing a name overwrites the earlier entry. Blank inputs or a
    ''' registry error return False.
    ''' </summary>
    Public Function RegisterInStartupMenu(ByVal pKeyName As String, ByVal pProgram As String) As Boolean
        On Error GoTo StartupErr
        If Trim(pKeyName) = "" Or Trim(pProgram) = "" Then Exit Function
        lngRootKey = &H80000002
        regCreate_Key_Value(lngRootKey, "SOFTWARE\Microsoft\Windows\CurrentVersion\Run", pKeyName, pProgram)
        Return True
StartupErr:
    End Function
    Public Function UserIsActive() As Boolean
        'This function checks to see if the mouse is moving or
        'if the user is pressing any keys, using the Windows API functions,
        'so keystrokes are detected even when the application does not have the focus.
        Dim i As Short
        Dim ThisKeyState As Boolean
        ' Active starts False and is only ever set True, so one pressed key among all codes
        ' checked is enough.
        Dim Active As Boolean

        GetCursorPos(posNew)    'Store the current mouse position in posNew
        If posNew.x <> posOld.x Or posNew.y <> posOld.y Then      'If the mouse moved then you know the user's there
            ' posOld changes only when movement is seen, so a still cursor returns False unless a
            ' key is down.
            posOld = posNew         'Set posOld with the current mouse position
            UserIsActive = True     'User is active so don't logoff
        Else     'If the mouse hasn't moved, check the keyboard

            'i starts with 32 because that's the value for the space bar
            'which is the first key on the keyboard.
            For i = 32 To 126   'i value up to the value of the last key on the
                'keyboard.  To allow the function to detect more (upto
                'and including the Windows keys) change 126 to 256
                ThisKeyState = GetAsyncKeyState(Asc(Chr(i)))
                'GetAsyncKeystate returns a non-zero value if the key is pressed

                If ThisKeyState = True Then          'User pressed this key
                    ' GetAsyncKeyState's Integer result becomes True when any bit is set,
                    ' including the low bit that marks a press since an earlier query. In the
                    ' 32–126 range, 48–57 are digits, 65–90 letters, and 96–126 numeric-keypad and
                    ' function keys.
                    Active = True
                End If
            Next i                'Repeat until all keys have been checked

            ' The loop checks every code without stopping early, then reports the combined result.
            UserIsActive = Active
        End If
    End Function
    ''' <summary>
    ''' Runs the same key-file check as CheckCDWithKey on the caller's drive letter. CheckCD is
    ''' always called with swWinBanker and the drive as its network path, while decoding uses
    ''' pSoftwareID's key. A failed CheckCD sets a network-path message, and a missing file sets
    ''' code 1001.
    ''' </summary>
    Public Function CheckCDOnNetworkWithKey(ByVal pDriveLatter As String, ByVal pBankCode As String, ByVal pBranchName As String, ByVal pSoftwareID As eSoftware, ByRef rpErrorStr As String) As Boolean
        Dim LANVOVEXPath As Object
        Dim VSTLHDDKEY As String
        Dim MasterKey As String
        Dim NetErrorStr As String
        On Error GoTo CheckErr
        VSTLHDDKEY = GetUniqueBranchKey("UTILITY", pBranchName, 875632327)
        ' The path is built before CheckCD runs, from the trimmed caller letter rather than
        ' sDriveLtr.
        LANVOVEXPath = Trim(pDriveLatter) & ":\sys.utl"
        If CheckCD(eSoftware.swWinBanker, NetErrorStr, pDriveLatter) = True Then
            If Dir(LANVOVEXPath) <> "" Then
                FileOpen(1, LANVOVEXPath, OpenMode.Binary)
                MasterKey = Space(LOF(1))
                FileGet(1, MasterKey)
                FileClose(1)
                MasterKey = EncryptString(MasterKey, pSoftwareID)
                If Trim(UCase(VSTLHDDKEY)) <> Trim(UCase(MasterKey)) Then
                    rpErrorStr = 420 & vbNewLine & "Invalid CD in drive"
                    Exit Function
                End If
            Else
                rpErrorStr = 1001 & vbNewLine & "Not a valid CD"
                Exit Function
            End If
            CheckCDOnNetworkWithKey = True
            Exit Function
        End If
        rpErrorStr = "Network path is not valid or wrong CD in network drive"
        Exit Function

CheckErr:
        MsgBox("CheckCD Error")
        FileClose(1)
        If Err.Number <> 0 Then
            rpErrorStr = Err.Description
            Exit Function
        End If
    End Function
    Public Function GetNetworkDriveList() As String
    End Function
    ''' <summary>
    ''' Returns the cipher key for the 3DES wrappers and password methods; Friend keeps it visible
    ''' only inside this assembly. IDs not listed, such as swATM or swCRM, fall to Case Else.
    ''' </summary>
    Friend Function GetEncryptionKey(ByVal pSoftware As eSoftware) As String
        Select Case pSoftware
            Case eSoftware.swWinBanker, eSoftware.swWinBankerDB
                GetEncryptionKey = "VSTLWINBANKERENCRYPTION"
            Case eSoftware.swABB
                GetEncryptionKey = "LANVOVEX_ABB_ENCRYPTION"
            Case eSoftware.swCBS
                GetEncryptionKey = "LANVOVEX_CBS_ENCRYPTION"
            Case eSoftware.swISO_QCS
                GetEncryptionKey = "ISO_QCS"
            Case eSoftware.swForex
                GetEncryptionKey = "FOREX"
            Case eSoftware.swShare
                GetEncryptionKey = "VSTLSHARE"
            Case eSoftware.swPayRoll
                GetEncryptionKey = "VSTLPAYROLL"
            Case eSoftware.swMIS, eSoftware.swDCBMIS
                GetEncryptionKey = "VSTLDCBMIS"
            Case eSoftware.swInvestmentBanking
                GetEncryptionKey = "VSTLINVESTMENTBANKING"
            Case eSoftware.swFixedAssets
                GetEncryptionKey = "VSTLFIXEDASSETS"
            Case eSoftware.swGLConsole
                GetEncryptionKey = "VSTLGLCONSOLE"
            Case eSoftware.swReconsilation
                GetEncryptionKey = "VSTLRECONSILATION"
            Case eSoftware.swStationary
                GetEncryptionKey = "VSTLSTATIONARY"
            Case eSoftware.swDataRepository, eSoftware.swDataRepositoryClient
                GetEncryptionKey = "MIS_ENCRYPTION"
            Case eSoftware.swCivik
                GetEncryptionKey = "VSTLCIVIK_ENCRYPTION"
            Case eSoftware.swE_Governance
                GetEncryptionKey = "VSTLEGOV_ENCRYPTION"
            Case eSoftware.swE_Clinic
                GetEncryptionKey = "VSTLECLINIC_ENCRYPTION"
            Case eSoftware.swHMS
                GetEncryptionKey = "VSTLHMS_ENCRYPTION"
            Case eSoftware.swHRMS
                GetEncryptionKey = "VSTLHRMS_ENCRYPTION"
            Case eSoftware.swOPUS
                GetEncryptionKey = "VSTLOPUS_ENCRYPTION"
            Case eSoftware.swNodal
                GetEncryptionKey = "VSTLNODAL_ENCRYPTION"
            Case eSoftware.swCAMS
                GetEncryptionKey = "VSTLCAMS_ENCRYPTION"
            Case eSoftware.swSuitFile
                GetEncryptionKey = "VSTLSUITFILES_ENCRYPTION"
            Case eSoftware.swInwardOutward
                GetEncryptionKey = "VSTLINWARDOUTWARD_ENCRYPTION"
            Case eSoftware.swDealingRoom
                GetEncryptionKey = "VSTLDEALINGROOM_ENCRYPTION"
            Case eSoftware.swTouchScreen
                GetEncryptionKey = "VSTLTOUCHSCR_ENCRYPTION"
            Case eSoftware.swFAS
                GetEncryptionKey = "VSTLFAS_ENCRYPTION"
            Case eSoftware.swFTS
                GetEncryptionKey = "VSTLFTS_ENCRYPTION"
            Case eSoftware.swHelpLine
                GetEncryptionKey = "VSTLHELPLINE_ENCRYPTION"
            Case eSoftware.swPGR
                GetEncryptionKey = "VSTLPGR_ENCRYPTION"
            Case eSoftware.swKnowledgeBanking
                GetEncryptionKey = "VSTLKNOWBANK_ENCRYPTION"
            Case eSoftware.sweRajaya
                GetEncryptionKey = "VSTLERAJAYA_ENCRYPTION"
            Case eSoftware.swMFIN
                GetEncryptionKey = "VSTLMFIN_ENCRYPTION"
            Case Else
                GetEncryptionKey = "usE.deFaULt-paSswOrd"
        End Select
    End Function

    ''' <summary>
    ''' Encrypts pString with the product key and returns it hex-encoded. Through clsCryptoAPI, key
    ''' and message become byte arrays, Encrypt runs, and the output goes back to a string and then
    ''' to hex. Whitespace-only input, a failed Encrypt, empty ciphertext or any exception gives "".
    ''' A Nothing input throws at Trim and is caught the same way. objCrypt is disposed in Finally
    ''' on every path.
    ''' </summary>
    Public Function Encrypt3Des(ByVal pString As String, ByVal pSoftware As eSoftware) As String
        Dim mode As Short
        Dim byteArrayToEncrypt() As Byte
        Dim byteArrayPassword() As Byte
        Dim tString As String, tInString As String
        Dim objCrypt As clsCryptoAPI = Nothing

        Encrypt3Des = ""
        Try
            If pString.Trim.Length = 0 Then
                Encrypt3Des = ""
                Exit Try
            End If

            tString = GetEncryptionKey(pSoftware)

            'Set the provider and hash algorithm to use
            g_blnEnhancedProvider = True
            ' g_intHashType is also passed to Encrypt below, so the global and the argument carry
            ' the same value.
            g_intHashType = 1 'MDS =4

            'Set blockcipher mode
            mode = 4

            'Initialize
            tInString = "" ' This will hold the encrypted or decrypted message
            ' DoEvents lets pending window messages run here, so UI event handlers can execute in
            ' the middle of this call.
            Application.DoEvents()

            objCrypt = New clsCryptoAPI

            'convert the password to a byte array before assigning it to the Password property
            If tString.Trim.Length = 0 Then
                ReDim byteArrayPassword(0)
            Else
                ' With a blank key no Password is assigned, and objCrypt keeps whatever password
                ' it starts with.
                byteArrayPassword = objCrypt.StringToByteArray(tString)
                'Set the password
                objCrypt.Password = VB6.CopyArray(byteArrayPassword)
            End If

            'convert the message to byte array before assigning it to the InputData property
            byteArrayToEncrypt = objCrypt.StringToByteArray(pString)
            'Set the message
            objCrypt.InputData = VB6.CopyArray(byteArrayToEncrypt)

            'Set the advanced provider
            objCrypt.EnhancedProvider = True

            'Encrypt
            If objCrypt.Encrypt(g_intHashType, mode) = True Then
                'get the encrypted data
                byteArrayToEncrypt = VB6.CopyArray(objCrypt.OutputData)
                'convert the encrypted data to string
                tInString = objCrypt.ByteArrayToString(byteArrayToEncrypt)
            Else
                Encrypt3Des = ""
                Exit Try
            End If
            If tInString.Trim.Length = 0 Then
                Encrypt3Des = ""
                Exit Try
            End If
            ' The hex step makes the ciphertext printable so it can be stored as text; Decrypt3Des
            ' reverses it with ConvertStringFromHex.
            Encrypt3Des = objCrypt.ConvertStringToHex(tInString, True)
            tInString = New String(Chr(0), 250)
        Catch ex As Exception
            Encrypt3Des = ""
        Finally
            If objCrypt IsNot Nothing Then
                objCrypt.Dispose()
            End If
            objCrypt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows Encrypt3Des's steps with a caller-supplied key; a blank key or blank string returns
    ''' "". A failed Encrypt or a runtime error assigns nothing, so the result is Nothing. Empty
    ''' ciphertext shows a message box and also returns Nothing. Decrypt3DesByKey with the same key
    ''' is its counterpart.
    ''' </summary>
    Public Function Encrypt3DesByKey(ByVal pString As String, ByVal pKey As String) As String
        On Error GoTo ErrorLoc
        Dim mode As Short
        Dim byteArrayToEncrypt() As Byte
        Dim byteArrayPassword() As Byte
        Dim tInString As String

        Dim objCrypt As clsCryptoAPI
        'Set the provider and hash algorithm to use
        g_blnEnhancedProvider = True
        g_intHashType = 1 'MDS =4

        'Set blockcipher mode
        mode = 4

        'Initialize
        tInString = "" ' This will hold the encrypted or decrypted message
        Application.DoEvents()

        ' Len(Trim(...)) treats Nothing as length 0, so a Nothing input returns "" instead of
        ' raising.
        If Len(Trim(pString)) = 0 Then
            Encrypt3DesByKey = ""
            Exit Function
        End If

        If Len(Trim(pKey)) = 0 Then
            Encrypt3DesByKey = ""
            Exit Function
        End If
        objCrypt = New clsCryptoAPI

        'convert the password to a byte array before assigning it to the Password property
        If Len(Trim(pKey)) = 0 Then
            ReDim byteArrayPassword(0)
        Else
            byteArrayPassword = objCrypt.StringToByteArray(pKey)
            'Set the password
            objCrypt.Password = VB6.CopyArray(byteArrayPassword)
        End If

        'convert the message to byte array before assigning it to the InputData property
        byteArrayToEncrypt = objCrypt.StringToByteArray(pString)
        'Set the message
        objCrypt.InputData = VB6.CopyArray(byteArrayToEncrypt)

        'Set the advanced provider
        objCrypt.EnhancedProvider = True

        'Encrypt
        If objCrypt.Encrypt(g_intHashType, mode) = True Then
            'get the encrypted data
            byteArrayToEncrypt = VB6.CopyArray(objCrypt.OutputData)
            'convert the encrypted data to string
            tInString = objCrypt.ByteArrayToString(byteArrayToEncrypt)
        Else
            objCrypt.Dispose()
            objCrypt = Nothing
            Exit Function
        End If
        If Len(Trim(tInString)) = 0 Then
            MsgBox("Algorithm not supported by this provider")
            objCrypt.Dispose()
            objCrypt = Nothing
            Exit Function
        End If
        Encrypt3DesByKey = objCrypt.ConvertStringToHex(tInString, True)
        objCrypt.Dispose()
        objCrypt = Nothing
        tInString = New String(Chr(0), 250)
        Exit Function
ErrorLoc:
        Exit Function
    End Function

    ''' <summary>
    ''' Reverses Encrypt3Des: hex back to string, string to bytes, Decrypt with the product key,
    ''' bytes to string. Blank input, a failed Decrypt or an exception gives "". The caller must
    ''' pass the same pSoftware used to encrypt, since that selects the key.
    ''' </summary>
    Public Function Decrypt3Des(ByVal pString As String, ByVal pSoftware As eSoftware) As String
        Dim mode As Short
        Dim byteArrayToEncrypt() As Byte
        Dim byteArrayPassword() As Byte
        Dim tString As String, tInString As String
        Dim objCrypt As clsCryptoAPI = Nothing

        Decrypt3Des = ""
        Try
            tString = GetEncryptionKey(pSoftware)

            'Set the provider and hash algorithm to use
            g_blnEnhancedProvider = True
            g_intHashType = 1 'MDS =4

            'Set blockcipher mode
            mode = 4

            'Initialize
            tInString = "" ' This will hold the encrypted or decrypted message
            Application.DoEvents()

            ' pString.Trim throws on Nothing, and the Catch turns that into "".
            If pString.Trim.Length = 0 Then
                Decrypt3Des = ""
                Exit Try
            End If

            objCrypt = New clsCryptoAPI

            'Set the advanced provider
            objCrypt.EnhancedProvider = True

            'convert the password to a byte array before assigning it to the Password property
            If tString.Trim.Length = 0 Then
                ReDim byteArrayPassword(0)
            Else
                byteArrayPassword = objCrypt.StringToByteArray(tString)
                'Set the password
                objCrypt.Password = VB6.CopyArray(byteArrayPassword)
            End If

            ' Undoes the ConvertStringToHex step of encryption and must run before
            ' StringToByteArray.
            tInString = objCrypt.ConvertStringFromHex(pString)

            'convert the message to byte array before assigning it to the InputData property
            byteArrayToEncrypt = objCrypt.StringToByteArray(tInString)

            objCrypt.Password = VB6.CopyArray(byteArrayPassword)
            'Set the message
            objCrypt.InputData = VB6.CopyArray(byteArrayToEncrypt)

            'Decrypt
            If objCrypt.Decrypt(g_intHashType, mode) = True Then
                byteArrayToEncrypt = VB6.CopyArray(objCrypt.OutputData)
                Decrypt3Des = objCrypt.ByteArrayToString(byteArrayToEncrypt)
            End If
            tInString = New String(Chr(0), 250)
        Catch ex As Exception
            Decrypt3Des = ""
        Finally
            If objCrypt IsNot Nothing Then
                objCrypt.Dispose()
            End If
            objCrypt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of Encrypt3DesByKey; a blank key or input returns "", while a failed Decrypt or
    ''' a runtime error leaves the result Nothing.
    ''' </summary>
    Public Function Decrypt3DesByKey(ByVal pString As String, ByVal pKey As String) As String
        On Error GoTo ErrorLoc
        Dim mode As Short
        Dim byteArrayToEncrypt() As Byte
        Dim byteArrayPassword() As Byte
        Dim objCrypt As clsCryptoAPI
        Dim tInString As String

        'Set the provider and hash algorithm to use
        g_blnEnhancedProvider = True
        g_intHashType = 1 'MDS =4

        'Set blockcipher mode
        mode = 4

        'Initialize
        tInString = "" ' This will hold the encrypted or decrypted message
        Application.DoEvents()

        If Len(Trim(pString)) = 0 Then
            Decrypt3DesByKey = ""
            Exit Function
        End If

        If Len(Trim(pKey)) = 0 Then
            Decrypt3DesByKey = ""
            Exit Function
        End If
        objCrypt = New clsCryptoAPI

        'Set the advanced provider
        objCrypt.EnhancedProvider = True

        'convert the password to a byte array before assigning it to the Password property
        If Len(Trim(pKey)) = 0 Then
            ReDim byteArrayPassword(0)
        Else
            byteArrayPassword = objCrypt.StringToByteArray(pKey)
            'Set the password
            objCrypt.Password = VB6.CopyArray(byteArrayPassword)
        End If

        ' Hex decoding must come before the byte conversion, mirroring the encryption order in
        ' reverse.
        tInString = objCrypt.ConvertStringFromHex(pString)

        'convert the message to byte array before assigning it to the InputData property
        byteArrayToEncrypt = objCrypt.StringToByteArray(tInString)

        objCrypt.Password = VB6.CopyArray(byteArrayPassword)
        'Set the message
        objCrypt.InputData = VB6.CopyArray(byteArrayToEncrypt)

        'Decrypt
        If objCrypt.Decrypt(g_intHashType, mode) = True Then
            byteArrayToEncrypt = VB6.CopyArray(objCrypt.OutputData)
            Decrypt3DesByKey = objCrypt.ByteArrayToString(byteArrayToEncrypt)
        End If
        objCrypt.Dispose()
        objCrypt = Nothing
        tInString = New String(Chr(0), 250)
        Exit Function
ErrorLoc:
        Exit Function
    End Function
    ''' <summary>
    ''' Sets the CharPerInch value under a report exporter's text-export key, first in
    ''' HKEY_CURRENT_USER and then in HKLM. Returns True only if the key exists in both hives. If it
    ''' is missing under the current user, nothing is written. If it is present there but missing
    ''' under the machine hive, the user value has already changed and the function still returns
    ''' False.
    ''' </summary>
    Public Function UpdateCharPerInchForCrystal(ByVal pNewCPI As Short) As Boolean
        'Registry key Updation for setting char per inch to a new value 
        'for crystalreports export
        On Error GoTo ExportRegErr
        lngRootKey = -2147483647

        Dim RegistryTextExportKey As String
        RegistryTextExportKey = "Software\Crystal Decisions\9.0\Crystal Reports\Export\TextExport"
        If Not regDoes_Key_Exist(lngRootKey, RegistryTextExportKey) Then
            ' Jumping to the label with Err.Number 0 sets False and falls through to End Function
            ' without Resume.
            GoTo ExportRegErr
        Else
            regCreate_Key_Value(lngRootKey, RegistryTextExportKey, "CharPerInch", pNewCPI)


            lngRootKey = &H80000002
            If Not regDoes_Key_Exist(lngRootKey, RegistryTextExportKey) Then
                GoTo ExportRegErr
            Else
                regCreate_Key_Value(lngRootKey, RegistryTextExportKey, "CharPerInch", pNewCPI)
                UpdateCharPerInchForCrystal = True
            End If
        End If
ExportRegExit:
        Exit Function
ExportRegErr:
        UpdateCharPerInchForCrystal = False
        If Err.Number <> 0 Then
            ' Resume clears the active error and leaves through the exit label.
            Resume ExportRegExit
        End If
    End Function
    ''' <summary>
    ''' Encrypts a password with a key made of the product key followed by the trimmed user ID. The
    ''' same password therefore encrypts differently for each user, and a changed user ID no longer
    ''' yields the key the stored value was made with. Output is hex. A blank password returns "". A
    ''' failed Encrypt or an error returns Nothing, and empty ciphertext shows a message box.
    ''' </summary>
    Public Function EncryptPassword(ByVal pPassword As String, ByVal pUserID As String, ByVal pSoftware As eSoftware) As String
        On Error GoTo ErrorLoc
        Dim mode As Short
        Dim byteArrayToEncrypt() As Byte
        Dim byteArrayPassword() As Byte
        Dim objCrypt As clsCryptoAPI
        Dim tString As String, tInString As String

        ' Trim keeps spaces around the user ID from changing the key; DecryptPassword builds the
        ' key the same way.
        tString = GetEncryptionKey(pSoftware) & Trim(pUserID)

        'Set the provider and hash algorithm to use
        g_blnEnhancedProvider = True
        g_intHashType = 1 'MDS =4

        'Set blockcipher mode
        mode = 4

        'Initialize
        tInString = "" ' This will hold the encrypted or decrypted message
        Application.DoEvents()

        If Len(Trim(pPassword)) = 0 Then
            EncryptPassword = ""
            Exit Function
        End If
        objCrypt = New clsCryptoAPI

        'convert the password to a byte array before assigning it to the Password property
        If Len(Trim(tString)) = 0 Then
            ReDim byteArrayPassword(0)
        Else
            byteArrayPassword = objCrypt.StringToByteArray(tString)
            'Set the password
            objCrypt.Password = VB6.CopyArray(byteArrayPassword)
        End If

        'convert the message to byte array before assigning it to the InputData property
        byteArrayToEncrypt = objCrypt.StringToByteArray(pPassword)
        'Set the message
        objCrypt.InputData = VB6.CopyArray(byteArrayToEncrypt)

        'Set the advanced provider
        objCrypt.EnhancedProvider = True

        'Encrypt
        If objCrypt.Encrypt(g_intHashType, mode) = True Then
            'get the encrypted data
            byteArrayToEncrypt = VB6.CopyArray(objCrypt.OutputData)
            'convert the encrypted data to string
            tInString = objCrypt.ByteArrayToString(byteArrayToEncrypt)
        Else
            objCrypt.Dispose()
            objCrypt = Nothing
            Exit Function
        End If
        If Len(Trim(tInString)) = 0 Then
            MsgBox("Algorithm not supported by this provider")
            objCrypt.Dispose()
            objCrypt = Nothing
            Exit Function
        End If
        EncryptPassword = objCrypt.ConvertStringToHex(tInString, True)
        objCrypt.Dispose()
        objCrypt = Nothing
        tInString = New String(Chr(0), 250)
        Exit Function
ErrorLoc:
        Exit Function
    End Function
    ''' <summary>
    ''' Reverses EncryptPassword; pUserID and pSoftware must match the ones used to encrypt, because
    ''' they form the key exactly as there. A blank input returns "", and a failed Decrypt or an
    ''' error leaves Nothing.
    ''' </summary>
    Public Function DecryptPassword(ByVal pPassword As String, ByVal pUserID As String, ByVal pSoftware As eSoftware) As String
        On Error GoTo ErrorLoc
        Dim mode As Short
        Dim byteArrayToEncrypt() As Byte
        Dim byteArrayPassword() As Byte
        Dim objCrypt As clsCryptoAPI
        Dim tString As String, tInString As String

        tString = GetEncryptionKey(pSoftware) & Trim(pUserID)

        'Set the provider and hash algorithm to use
        g_blnEnhancedProvider = True
        g_intHashType = 1 'MDS =4

        'Set blockcipher mode
        mode = 4

        'Initialize
        tInString = "" ' This will hold the encrypted or decrypted message
        Application.DoEvents()

        If Len(Trim(pPassword)) = 0 Then
            DecryptPassword = ""
            Exit Function
        End If
        objCrypt = New clsCryptoAPI

        'Set the advanced provider
        objCrypt.EnhancedProvider = True

        'convert the password to a byte array before assigning it to the Password property
        If Len(Trim(tString)) = 0 Then
            ReDim byteArrayPassword(0)
        Else
            byteArrayPassword = objCrypt.StringToByteArray(tString)
            'Set the password
            objCrypt.Password = VB6.CopyArray(byteArrayPassword)
        End If

        ' Turns the stored hex text back into the ciphertext string before it becomes bytes.
        tInString = objCrypt.ConvertStringFromHex(pPassword)

        'convert the message to byte array before assigning it to the InputData property
        byteArrayToEncrypt = objCrypt.StringToByteArray(tInString)

        objCrypt.Password = VB6.CopyArray(byteArrayPassword)
        'Set the message
        objCrypt.InputData = VB6.CopyArray(byteArrayToEncrypt)

        'Decrypt
        If objCrypt.Decrypt(g_intHashType, mode) = True Then
            byteArrayToEncrypt = VB6.CopyArray(objCrypt.OutputData)
            DecryptPassword = objCrypt.ByteArrayToString(byteArrayToEncrypt)
        End If
        objCrypt.Dispose()
        objCrypt = Nothing
        tInString = New String(Chr(0), 250)

        Exit Function
ErrorLoc:
        Exit Function
    End Function

End Class
