' Creates and reads per-product expiry files. Each file is a one-row DataTable written as XML and
' then encrypted in place by clsFunctions. CreateExpiryFile builds the row and writes the file.
' GetExpDateCode and GetDates decrypt a file to a temporary copy, load it through OpenDT and read
' the row back. All methods share dtXML and sXMLFile, so sXMLFile must be set before each OpenDT
' call, because OpenDT rebuilds the table from that path. GetExpDateCode also rewrites the
' encrypted file with advanced last-run dates, while GetDates only reads.
Imports System.Data
Imports Microsoft
Public Class ExpiryChecking

    ''' <summary>
    ''' Table shared by every method. OpenDT replaces it on each call, so rows from an earlier call
    ''' on the same instance never carry over.
    ''' </summary>
    Dim dtXML As DataTable
    ''' <summary>
    ''' Path that OpenDT loads from. An empty string gives a blank table; a decrypted temporary file
    ''' gives that file's row.
    ''' </summary>
    Dim sXMLFile As String
    Dim dWorkingDate As Date

    ''' <summary>
    ''' Builds an empty table with the fixed column set. The XML reader relies on these columns, so
    ''' a column added here must also be written by CreateExpiryFile or allow nulls.
    ''' </summary>
    Private Sub CreateDS()
        dtXML = New DataTable
        ' The table name is what WriteXml uses for each row element and what ReadXml matches when
        ' loading, so files written and read here must keep the same name.
        dtXML.TableName = "dtXML"
        With dtXML
            .Columns.Add("StartDate", GetType(System.DateTime))
            .Columns.Add("EndDate", GetType(System.DateTime))
            .Columns.Add("ExpiryCode", GetType(String))
            .Columns.Add("BankName", GetType(String))
            .Columns.Add("BranchName", GetType(String))
            .Columns.Add("CityName", GetType(String))
            .Columns.Add("SoftwareID", GetType(Integer))

            ' Last-run dates stay null in a newly created file. GetExpDateCode fills them the
            ' first time it reads the file.
            .Columns.Add("LRSysDate", GetType(System.DateTime))
            .Columns.Add("LRWorkDate", GetType(System.DateTime))
        End With
    End Sub

    ''' <summary>
    ''' Drops any previous table, builds a fresh one, and fills it from sXMLFile only when that path
    ''' is non-blank and the file exists. Otherwise callers get the empty schema.
    ''' </summary>
    Private Sub OpenDT()
        If dtXML Is Nothing = False Then dtXML = Nothing
        ' Trim is called on sXMLFile, so it must be set (even to an empty string) before OpenDT
        ' runs.
        If sXMLFile.Trim = "" Or Dir(sXMLFile.Trim) = "" Then
            CreateDS()
        Else
            CreateDS()
            ' Loads the stored rows into the columns that CreateDS just created.
            dtXML.ReadXml(sXMLFile)
        End If

    End Sub

    ''' <summary>
    ''' Maps a product to the bare name of its expiry key file. CreateExpiryFile writes that file,
    ''' optionally under a folder.
    ''' </summary>
    Private Function GetExpiryFileName(ByVal pSoftware As clsFunctions.eSoftware) As String
        Dim sFileName As String
        sFileName = ""

        Select Case pSoftware
            Case clsFunctions.eSoftware.swWinBanker
                sFileName = "WBKeys.Key"
            ' WinBankerDB shares the WinBanker key file, so both products use one expiry file.
            Case clsFunctions.eSoftware.swWinBankerDB
                sFileName = "WBKeys.Key"
            Case clsFunctions.eSoftware.swABB
                sFileName = "ABBKeys.Key"
            Case clsFunctions.eSoftware.swCBS
                sFileName = "CBSKeys.Key"
            Case clsFunctions.eSoftware.swISO_QCS
                sFileName = "ISOKeys.Key"
            Case clsFunctions.eSoftware.swForex
                sFileName = "ForexKeys.Key"
            Case clsFunctions.eSoftware.swShare
                sFileName = "ShareKeys.Key"
            Case clsFunctions.eSoftware.swPayRoll
                sFileName = "PayRollKeys.Key"
            Case clsFunctions.eSoftware.swDCBMIS
                sFileName = "DCBMISKeys.Key"
            Case clsFunctions.eSoftware.swMIS
                sFileName = "MISKeys.Key"
            Case clsFunctions.eSoftware.swInvestmentBanking
                sFileName = "IBankKeys.Key"
            Case clsFunctions.eSoftware.swFixedAssets
                sFileName = "FixAssKeys.Key"
            Case clsFunctions.eSoftware.swGLConsole
                sFileName = "GLConKeys.Key"
            Case clsFunctions.eSoftware.swReconsilation
                sFileName = "RecoKeys.Key"
            Case clsFunctions.eSoftware.swStationary
                sFileName = "StatKeys.Key"
            Case clsFunctions.eSoftware.swMobileBanking
                sFileName = "MobBankKeys.Key"
            Case clsFunctions.eSoftware.swMFIN
                sFileName = "mFinKeys.Key"
            Case clsFunctions.eSoftware.swDataRepository
                sFileName = "DataRepKeys.Key"
            ' The repository client shares the repository key file.
            Case clsFunctions.eSoftware.swDataRepositoryClient
                sFileName = "DataRepKeys.Key"
            Case clsFunctions.eSoftware.swCivik
                sFileName = "CivikKeys.Key"
            Case clsFunctions.eSoftware.swE_Governance
                sFileName = "eGovKeys.Key"
            Case clsFunctions.eSoftware.swE_Clinic
                sFileName = "eClinKeys.Key"
            Case clsFunctions.eSoftware.swHMS
                sFileName = "HMSKeys.Key"
            Case clsFunctions.eSoftware.swHRMS
                sFileName = "HRMSKeys.Key"
            Case clsFunctions.eSoftware.swOPUS
                sFileName = "OpusKeys.Key"
            Case clsFunctions.eSoftware.swNodal
                sFileName = "NodalKeys.Key"
            Case clsFunctions.eSoftware.swCAMS
                sFileName = "CAMSKeys.Key"
            Case clsFunctions.eSoftware.swSuitFile
                sFileName = "SFSKeys.Key"
            Case clsFunctions.eSoftware.swInwardOutward
                sFileName = "IOKeys.Key"
            Case clsFunctions.eSoftware.swDealingRoom
                sFileName = "DRoomKeys.Key"
            Case clsFunctions.eSoftware.swTouchScreen
                sFileName = "TSKeys.Key"
            Case clsFunctions.eSoftware.swFAS
                sFileName = "FASKeys.Key"
            Case clsFunctions.eSoftware.swFTS
                sFileName = "FTSKeys.Key"
            Case clsFunctions.eSoftware.sweRajaya
                sFileName = "eRajyaKeys.Key"
            Case clsFunctions.eSoftware.swHelpLine
                sFileName = "HelpLineKeys.Key"
            Case clsFunctions.eSoftware.swKnowledgeBanking
                sFileName = "KnowBankKeys.Key"
            Case clsFunctions.eSoftware.swERP
                sFileName = "ERPKeys.Key"

            Case clsFunctions.eSoftware.swTourism
                sFileName = "TourismKeys.Key"
            Case clsFunctions.eSoftware.swLPS
                sFileName = "LPSKeys.Key"
            Case clsFunctions.eSoftware.swUniversity
                sFileName = "UMS.Key"
            Case clsFunctions.eSoftware.swHRSuite
                sFileName = "HRSuite.Key"
            Case clsFunctions.eSoftware.swAdminSuite
                sFileName = "AdmSuite.Key"
            Case clsFunctions.eSoftware.swInventory
                sFileName = "Inventory.Key"
            Case clsFunctions.eSoftware.swLibrary
                sFileName = "Library.Key"
            Case clsFunctions.eSoftware.swRTI
                sFileName = "RTI.Key"
        End Select

        ' Any product not listed above returns an empty string.
        Return sFileName

    End Function

    ''' <summary>
    ''' Builds a name from the enum's numeric value followed by ".xml". Concatenating an enum
    ''' converts its underlying number to text, so a member whose value is 5 yields "5.xml".
    ''' Unlisted products return an empty string.
    ''' </summary>
    Public Function GetFileNameForChecking(ByVal pSoftware As clsFunctions.eSoftware) As String

        Dim sFileName As String = ""
        Select Case pSoftware
            Case clsFunctions.eSoftware.swWinBanker
                sFileName = clsFunctions.eSoftware.swWinBanker & ".xml"
            Case clsFunctions.eSoftware.swWinBankerDB
                ' WinBankerDB deliberately reuses swWinBanker's number, so both map to the same
                ' name.
                sFileName = clsFunctions.eSoftware.swWinBanker & ".xml"
            Case clsFunctions.eSoftware.swABB
                sFileName = clsFunctions.eSoftware.swABB & ".xml"
            Case clsFunctions.eSoftware.swCBS
                sFileName = clsFunctions.eSoftware.swCBS & ".xml"
            Case clsFunctions.eSoftware.swISO_QCS
                sFileName = clsFunctions.eSoftware.swISO_QCS & ".xml"
            Case clsFunctions.eSoftware.swForex
                sFileName = clsFunctions.eSoftware.swForex & ".xml"
            Case clsFunctions.eSoftware.swShare
                sFileName = clsFunctions.eSoftware.swShare & ".xml"
            Case clsFunctions.eSoftware.swPayRoll
                sFileName = clsFunctions.eSoftware.swPayRoll & ".xml"
            Case clsFunctions.eSoftware.swDCBMIS
                sFileName = clsFunctions.eSoftware.swDCBMIS & ".xml"
            Case clsFunctions.eSoftware.swMIS
                sFileName = clsFunctions.eSoftware.swMIS & ".xml"
            Case clsFunctions.eSoftware.swInvestmentBanking
                sFileName = clsFunctions.eSoftware.swInvestmentBanking & ".xml"
            Case clsFunctions.eSoftware.swFixedAssets
                sFileName = clsFunctions.eSoftware.swFixedAssets & ".xml"
            Case clsFunctions.eSoftware.swGLConsole
                sFileName = clsFunctions.eSoftware.swGLConsole & ".xml"
            Case clsFunctions.eSoftware.swReconsilation
                sFileName = clsFunctions.eSoftware.swReconsilation & ".xml"
            Case clsFunctions.eSoftware.swStationary
                sFileName = clsFunctions.eSoftware.swStationary & ".xml"
            Case clsFunctions.eSoftware.swMobileBanking
                sFileName = clsFunctions.eSoftware.swMobileBanking & ".xml"
            Case clsFunctions.eSoftware.swMFIN
                sFileName = clsFunctions.eSoftware.swMFIN & ".xml"
            Case clsFunctions.eSoftware.swDataRepository
                sFileName = clsFunctions.eSoftware.swDataRepository & ".xml"
            Case clsFunctions.eSoftware.swDataRepositoryClient
                ' The client reuses swDataRepository's number, matching the shared key file above.
                sFileName = clsFunctions.eSoftware.swDataRepository & ".xml"
            Case clsFunctions.eSoftware.swCivik
                sFileName = clsFunctions.eSoftware.swCivik & ".xml"

            Case clsFunctions.eSoftware.swE_Governance
                sFileName = clsFunctions.eSoftware.swE_Governance & ".xml"
            Case clsFunctions.eSoftware.swE_Clinic
                sFileName = clsFunctions.eSoftware.swE_Clinic & ".xml"
            Case clsFunctions.eSoftware.swHMS
                sFileName = clsFunctions.eSoftware.swHMS & ".xml"
            Case clsFunctions.eSoftware.swHRMS
                sFileName = clsFunctions.eSoftware.swHRMS & ".xml"

            Case clsFunctions.eSoftware.swOPUS
                sFileName = clsFunctions.eSoftware.swOPUS & ".xml"
            Case clsFunctions.eSoftware.swNodal
                sFileName = clsFunctions.eSoftware.swNodal & ".xml"
            Case clsFunctions.eSoftware.swCAMS
                sFileName = clsFunctions.eSoftware.swCAMS & ".xml"
            Case clsFunctions.eSoftware.swSuitFile
                sFileName = clsFunctions.eSoftware.swSuitFile & ".xml"

            Case clsFunctions.eSoftware.swInwardOutward
                sFileName = clsFunctions.eSoftware.swInwardOutward & ".xml"
            Case clsFunctions.eSoftware.swDealingRoom
                sFileName = clsFunctions.eSoftware.swDealingRoom & ".xml"
            Case clsFunctions.eSoftware.swTouchScreen
                sFileName = clsFunctions.eSoftware.swTouchScreen & ".xml"
            Case clsFunctions.eSoftware.swFAS
                sFileName = clsFunctions.eSoftware.swFAS & ".xml"
            Case clsFunctions.eSoftware.swFTS
                sFileName = clsFunctions.eSoftware.swFTS & ".xml"
            Case clsFunctions.eSoftware.sweRajaya
                sFileName = clsFunctions.eSoftware.sweRajaya & ".xml"
            Case clsFunctions.eSoftware.swHelpLine
                sFileName = clsFunctions.eSoftware.swHelpLine & ".xml"
            Case clsFunctions.eSoftware.swERP
                sFileName = clsFunctions.eSoftware.swERP & ".xml"
            Case clsFunctions.eSoftware.swTourism
                sFileName = clsFunctions.eSoftware.swTourism & ".xml"
            Case clsFunctions.eSoftware.swLPS
                sFileName = clsFunctions.eSoftware.swLPS & ".xml"
            Case clsFunctions.eSoftware.swUniversity
                sFileName = clsFunctions.eSoftware.swUniversity & ".xml"
            Case clsFunctions.eSoftware.swHRSuite
                sFileName = clsFunctions.eSoftware.swHRSuite & ".xml"
            Case clsFunctions.eSoftware.swAdminSuite
                sFileName = clsFunctions.eSoftware.swAdminSuite & ".xml"
            Case clsFunctions.eSoftware.swInventory
                sFileName = clsFunctions.eSoftware.swInventory & ".xml"
            Case clsFunctions.eSoftware.swLibrary
                sFileName = clsFunctions.eSoftware.swLibrary & ".xml"
            Case clsFunctions.eSoftware.swRTI
                sFileName = clsFunctions.eSoftware.swRTI & ".xml"

            Case clsFunctions.eSoftware.swKnowledgeBanking
                sFileName = clsFunctions.eSoftware.swKnowledgeBanking & ".xml"
        End Select

        Return sFileName

    End Function

    ''' <summary>
    ''' Writes a new encrypted expiry file holding one row. Returns True on success. On any
    ''' exception it returns False with the message in rpErrMsg. pInstCode is not used in the body.
    ''' </summary>
    Public Function CreateExpiryFile(ByVal pExpiryDate As Date, ByVal pSoftware As clsFunctions.eSoftware, ByVal pInstName1 As String, ByVal pInstName2 As String, ByVal pCity As String, ByVal pInstCode As String, ByRef rpErrMsg As String, Optional ByVal pPath As String = "") As Boolean

        Dim oFunc As New clsFunctions
        Dim sFPath As String
        ' With a folder, the key file name is appended after a backslash. Without one, the bare
        ' name resolves against the current directory.
        If Trim(pPath) <> "" Then 'IF PATH EMPTY CREATE IN CURRENT DIRECTORY
            sFPath = pPath & "\" & GetExpiryFileName(pSoftware)
        Else
            sFPath = GetExpiryFileName(pSoftware)
        End If
        ' Clearing the path before OpenDT guarantees a blank table, not rows from whatever file
        ' the instance loaded last.
        sXMLFile = ""

        Try
            OpenDT() ' OPEN THE XML TABLE

            Dim drXML As DataRow
            Dim sUniqKey As String

            sXMLFile = sFPath ' FileName

            drXML = dtXML.NewRow
            ' Every file gets the same fixed start date; only the end date comes from the caller.
            drXML("StartDate") = CDate("01-jan-2006")
            drXML("EndDate") = pExpiryDate
            drXML("BankName") = pInstName1
            drXML("BranchName") = pInstName2
            drXML("CityName") = pCity
            drXML("SoftwareID") = pSoftware

            ' The code is derived in two stages with the same constant. First a key is built from
            ' the two institution names, then that key is combined with the formatted expiry date.
            ' Changing either name or the date therefore changes ExpiryCode.
            sUniqKey = oFunc.GetUniqueBranchKey(pInstName1, pInstName2, 875632327)
            drXML("ExpiryCode") = oFunc.GetUniqueBranchKey(sUniqKey, pExpiryDate.ToString("DDMMMYYYY"), 875632327)
            dtXML.Rows.Add(drXML)

            ' Any existing file is removed first so WriteXml creates it fresh.
            If My.Computer.FileSystem.FileExists(sXMLFile) = True Then My.Computer.FileSystem.DeleteFile(sXMLFile)
            dtXML.WriteXml(sXMLFile)
            ' The plain XML on disk is replaced by its encrypted form through clsFunctions.
            oFunc.EncryptFile(sXMLFile)

            CreateExpiryFile = True
        Catch ex As Exception
            rpErrMsg = ex.Message
            CreateExpiryFile = False
        End Try
        oFunc = Nothing

    End Function

    ''' <summary>
    ''' Decrypts the expiry file, checks that it belongs to pSoftware, and returns its code, end
    ''' date and previous last-run dates. It then advances those dates in the file and re-encrypts
    ''' it. The file must contain at least one row, since only row 0 is read.
    ''' </summary>
    Public Function GetExpDateCode(ByVal pExpiryFile As String, ByVal pWorkingDate As Date, ByVal pSoftware As clsFunctions.eSoftware, ByRef rpExpiryDate As Date, ByRef rpExpCode As String, ByRef rpLRSysDate As Date, ByRef rpLRWorkDate As Date, ByRef rpErrMsg As String) As Boolean

        Dim tFName As String 'Temporary(decrypted) file name
        Dim oFunc As New clsFunctions
        tFName = ""
        Try
            ' Leaving here returns False with only rpErrMsg set; the other ByRef outputs keep
            ' their incoming values.
            If pExpiryFile.Trim = "" Or My.Computer.FileSystem.FileExists(pExpiryFile) = False Then
                rpErrMsg = "Software expiry file not found"
                Exit Function
            End If

            Dim ctCurrent As Threading.Thread = Threading.Thread.CurrentThread

            SyncLock ctCurrent

                ' A GUID-based name gives each call its own temporary file, so concurrent checks
                ' do not share a decrypted copy.
                tFName = Me.GetTempFileName
            End SyncLock

            ' The decrypted XML goes to the temporary file; the original stays encrypted until it
            ' is rewritten below.
            oFunc.DecryptFile(pExpiryFile, tFName)

            ' OpenDT reads whatever sXMLFile points to, so the temporary path must be set first.
            sXMLFile = tFName
            OpenDT()

            '/* Check software ID in expiry file and current software id

            If dtXML.Rows(0)("SoftwareID") <> pSoftware Then
                ' On a product mismatch, every output is reset and False is returned without
                ' rewriting the file.
                rpExpCode = ""
                ' A date of 1900 marks "no value" for the caller in the mismatch case.
                rpExpiryDate = CDate("01-01-1900")
                rpLRSysDate = CDate("01-01-1900")
                rpLRWorkDate = CDate("01-01-1900")
                rpErrMsg = "Not a valid expiry file for current software"
                Exit Function
            End If

            rpExpCode = dtXML.Rows(0)("ExpiryCode")
            rpExpiryDate = dtXML.Rows(0)("EndDate")

            '/* CHECK THE LAST RUN SYSTEM DATE AND LAST RUN WORKING DATE

            If IsDBNull(dtXML.Rows(0)("LRSysDate")) = True Then
                ' On the first check, the stored date becomes now and the same value is returned
                ' to the caller.
                dtXML.Rows(0)("LRSysDate") = Now
                rpLRSysDate = dtXML.Rows(0)("LRSysDate")
            Else
                rpLRSysDate = dtXML.Rows(0)("LRSysDate")
                ' Otherwise the caller gets the stored value from before any update. The stored
                ' value only moves forward. If it holds 10:00 on day D, Today (midnight of D) is
                ' not later, so it stays. On day D+1, midnight of D+1 is later, so it becomes now.
                If Date.Today > dtXML.Rows(0)("LRSysDate") Then dtXML.Rows(0)("LRSysDate") = Now
            End If


            ' On the first check, the working date is stored without its time part.
            If IsDBNull(dtXML.Rows(0)("LRWorkDate")) = True Then
                dtXML.Rows(0)("LRWorkDate") = pWorkingDate.Date
                rpLRWorkDate = dtXML.Rows(0)("LRWorkDate")

            Else
                rpLRWorkDate = dtXML.Rows(0)("LRWorkDate")
                ' The caller again receives the stored value from before the update. A working
                ' date of March 5 replaces a stored March 4. A working date of March 3 leaves
                ' March 4, so this date never goes back.
                If pWorkingDate > dtXML.Rows(0)("LRWorkDate") Then dtXML.Rows(0)("LRWorkDate") = pWorkingDate.Date
            End If

            ' The updated table is written over the original path and re-encrypted, so the new
            ' last-run dates persist for the next check.
            If My.Computer.FileSystem.FileExists(pExpiryFile) = True Then My.Computer.FileSystem.DeleteFile(pExpiryFile)
            dtXML.WriteXml(pExpiryFile)
            oFunc.EncryptFile(pExpiryFile)

            Return True
        Catch ex As Exception
            rpErrMsg = ex.Message
            ' Unlike GetDates, failures are rethrown after rpErrMsg is set, so callers must catch
            ' them.
            Throw ex
        Finally
            Try
                ' The decrypted copy is always removed, even after a failure. Errors while
                ' deleting it are ignored so they do not hide the real result.
                If My.Computer.FileSystem.FileExists(tFName) = True Then My.Computer.FileSystem.DeleteFile(tFName)
            Catch ex As Exception
            Finally
                oFunc = Nothing
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Builds a path in the user's temp folder from the first 6 and last 12 characters of a new
    ''' GUID. For example, "3f2504e0-4f89-11d3-9a0c-0305e82c3301" gives "3f25040305e82c3301.tmp".
    ''' Returns an empty string if anything fails.
    ''' </summary>
    Private Function GetTempFileName() As String
        Dim sGuid As String
        Dim tName As String = ""
        sGuid = ""

        Try
            Dim oGuid As Guid = Guid.NewGuid()
            sGuid = oGuid.ToString
            tName = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & sGuid.Substring(0, 6) & Right(sGuid, 12) & ".tmp"

        Catch ex As Exception
            tName = ""
        End Try

        Return tName
    End Function

    ''' <summary>
    ''' Read-only counterpart of GetExpDateCode. It decrypts the file and returns the code, end
    ''' date, product id, first institution name and last-run dates. It does not check the product
    ''' and never rewrites the file. It returns False when the file is missing or on any exception,
    ''' with the message in rpErrMsg.
    ''' </summary>
    Public Function GetDates(ByVal pExpiryFile As String, ByVal pWorkingDate As Date, ByRef rpExpiryDate As Date, ByRef rpExpCode As String, ByRef rpLRSysDate As Date, ByRef rpLRWorkDate As Date, ByRef rpSoftID As Integer, ByRef rpErrMsg As String, Optional ByRef rpInstName As String = "") As Boolean

        Dim tFName As String 'Temporary(decrypted) file name
        Dim oFunc As New clsFunctions
        tFName = ""
        ' This check runs before the Try, so a missing file returns False with no temporary file
        ' created.
        If pExpiryFile.Trim = "" Or My.Computer.FileSystem.FileExists(pExpiryFile) = False Then
            rpErrMsg = "Software expiry file not found"
            Exit Function
        End If
        Try

            Dim ctCurrent As Threading.Thread = Threading.Thread.CurrentThread

            SyncLock ctCurrent
                tFName = Me.GetTempFileName
            End SyncLock

            oFunc.DecryptFile(pExpiryFile, tFName)

            sXMLFile = tFName
            OpenDT()

            rpExpCode = dtXML.Rows(0)("ExpiryCode")
            rpExpiryDate = dtXML.Rows(0)("EndDate")
            rpSoftID = dtXML.Rows(0)("SoftwareID")
            ' Only the first institution name is returned. The second name and the city are not
            ' read.
            rpInstName = dtXML.Rows(0)("BankName")
            'CHECK THE LAST RUN SYSTEM DATE AND LAST RUN WORKING DATE
            If IsDBNull(dtXML.Rows(0)("LRSysDate")) = True Then
                ' A file never checked by GetExpDateCode reports today as its last system run,
                ' without storing it.
                rpLRSysDate = Date.Now.Date
            Else
                rpLRSysDate = dtXML.Rows(0)("LRSysDate")
            End If

            If IsDBNull(dtXML.Rows(0)("LRWorkDate")) = True Then
                ' Likewise, a missing last working date falls back to the caller's working date,
                ' time part included.
                rpLRWorkDate = pWorkingDate
            Else
                rpLRWorkDate = dtXML.Rows(0)("LRWorkDate")
            End If

            Return True
        Catch ex As Exception
            ' Exceptions are swallowed here, so the function returns False and the caller sees
            ' only the message.
            rpErrMsg = ex.Message

        Finally
            Try
                ' The temporary decrypted copy is deleted whether or not reading succeeded.
                If My.Computer.FileSystem.FileExists(tFName) = True Then My.Computer.FileSystem.DeleteFile(tFName)
            Catch ex As Exception
            Finally
                oFunc = Nothing
            End Try
        End Try
    End Function

End Class
