' Validates uploaded file bytes against per-process-type rules stored in FileCheckingParameter and
' ValidExtension, and maintains those rules. ValidateUploadFile loads the rules and writes the
' bytes to an archive folder under a session-prefixed name. It then runs the enabled checks in
' order: virus scan, extension, size, duplicate hash. The first failure sets the ByRef result
' code, records a FileControlHistory row and returns False. The private flag fields carry each
' outcome from ValidateUploadFile into InsertFileControlHistory, so they must be set before that
' call. The Set and Get methods replace or read the rule rows for one process type.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Web
Imports Solroza.General
Imports Solroza.Banking.CBS.Enums
Imports System.Security.Cryptography
Imports System.IO
Public Class dFileUploadValidationControl
    Inherits DataCommon
#Region "Class Level Constants"
    Protected Const gModuleName As String = "dFileUploadValidationControl"
    Protected Const TableName As String = "dFileUploadValidationControl"
#End Region
    ''' <summary>
    ''' Outcome flags shared by ValidateUploadFile and InsertFileControlHistory. ValidateUploadFile
    ''' sets them as each check runs, and the history insert writes their current values as 1 or 0
    ''' columns.
    ''' </summary>
    Private IsFileAccessChecking As Boolean = False
    Private IsVirusInfected As Boolean = False
    Private IsDeleted As Boolean = False
    Private IsExtensionCheckingFailed As Boolean = False
    Private IsSizeCheckingFailed As Boolean = False
    Private IsDuplicate As Boolean = False
    Private IsProcessed As Boolean = False
    ''' <summary>
    ''' Full path of the archived copy of the upload. It starts as the viewer folder and is extended
    ''' with the session-prefixed file name before the bytes are written.
    ''' </summary>
    Private strArchivePath As String = ""
    ''' <summary>
    ''' Returns True only when every enabled check passes. On each failure it sets pResutCode,
    ''' records history and returns False. Database or IO errors are wrapped by LANVOVEXError and
    ''' rethrown rather than returned.
    ''' </summary>
    Public Function ValidateUploadFile(ByVal pProcessType As EnumClass.UploadProcessType, ByVal pPostedFile As Byte(), ByVal pPassingLevel As Integer,
                                       ByVal pUserId As Integer, ByVal pIpAddress As String, ByVal pAppServerName As String, ByRef pResutCode As EnumClass.FileControlResultCode, ByVal pRefNo As String, ByVal pFileName As String, ByVal pViewerPath As String) As Boolean
        Dim strSQL As String = ""
        Dim dt As New DataTable
        Dim clsGeneral As clsFunctions
        Dim strStrArray() As String
        Dim extn As String = "", FileHash As String = ""
        Dim ValidSize As Int32 = 0
        Dim Extension As String = "", DuplicateChecking As Boolean = False
        Dim SizeChecking As Boolean = False, ExtensionChecking As Boolean = False, VirusChecking As Boolean = False, FileAccessChecking As Boolean = False
        Try
            ' Oracle reads the size limit from a column named Size1 and other databases from Size;
            ' GetExtensionParameter makes the same split.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The left outer join keeps the parameter row even without a ValidExtension row.
                ' In that case Extension and the size are null and become an empty string and 0
                ' below.
                strSQL = "SELECT fc.*,e.Extension,e.Size1 FROM FileCheckingParameter fc  left outer join ValidExtension e on e.ProcessType = fc.ProcessType " & _
                            " where fc.ProcessType = " & pProcessType & ""
            Else
                strSQL = "SELECT fc.*,e.Extension,e.Size FROM FileCheckingParameter fc  left outer join ValidExtension e on e.ProcessType = fc.ProcessType " & _
                                   " where fc.ProcessType = " & pProcessType & ""
            End If
            dt = OpenDataTable(strSQL, "ValidExtension", True)
            ' Only the first row is used. With no parameter row for the process type, validation
            ' stops with ValidationParameterProblem before anything is hashed or written.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                FileAccessChecking = dt.Rows(0)("FileAccessChecking")
                VirusChecking = dt.Rows(0)("VirusChecking")
                ExtensionChecking = dt.Rows(0)("ExtensionChecking")
                DuplicateChecking = dt.Rows(0)("DuplicateChecking")
                SizeChecking = dt.Rows(0)("SizeChecking")
                Extension = IIf(IsDBNull(dt.Rows(0)("Extension")), "", dt.Rows(0)("Extension")).ToString
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ValidSize = IIf(Not IsNumeric(dt.Rows(0)("Size1")), 0, dt.Rows(0)("Size1"))
                Else
                    ValidSize = IIf(Not IsNumeric(dt.Rows(0)("Size")), 0, dt.Rows(0)("Size"))
                End If
                ' The archive folder comes from pViewerPath, not from the ArchivePath column
                ' stored by SetFileUploadParameter.
                strArchivePath = pViewerPath
            Else
                pResutCode = EnumClass.FileControlResultCode.ValidationParameterProblem
                Return False

            End If
            ' The hash is taken from the in-memory bytes, so the duplicate check compares content
            ' regardless of file name.
            FileHash = GetFileHashing(pPostedFile)

            ' Falls back to the process's current working directory when the viewer folder is
            ' missing. The trim and append then leave exactly one trailing backslash.
            If Not Directory.Exists(strArchivePath) Then strArchivePath = System.IO.Directory.GetCurrentDirectory() & "\"
            strArchivePath = strArchivePath.TrimEnd("\") + "\"


            ' For a client path such as C:\docs\a.pdf (13 chars, last backslash at index 7), the
            ' substring is \a.pdf and Right keeps its last 5 chars, a.pdf. The session ID prefix
            ' then gives SessionID_a.pdf, which keeps equal names from different sessions apart.
            ' This requires a current web request with session state.
            If pFileName.Contains("\") Then
                strArchivePath = strArchivePath + HttpContext.Current.Session.SessionID + "_" + Path.GetFileName(Right(pFileName.Substring(pFileName.LastIndexOf("\"), (pFileName.Length - pFileName.LastIndexOf("\"))), pFileName.Substring(pFileName.LastIndexOf("\"), (pFileName.Length - pFileName.LastIndexOf("\"))).ToString.Length - 1))
            Else
                strArchivePath = strArchivePath + HttpContext.Current.Session.SessionID + "_" + Path.GetFileName(pFileName.Trim)

            End If
            ' The bytes must be on disk before the scan, which works on a path. Passing False
            ' overwrites any existing file at that path.
            My.Computer.FileSystem.WriteAllBytes(strArchivePath, pPostedFile, False)
            If VirusChecking Then
                IsVirusInfected = VirusFound(strArchivePath, pResutCode)
                If IsVirusInfected Then
                    ' Only a confirmed infection deletes the archived file. When the scanner is
                    ' missing, the code is AntiVirusInstallationProblem and the file stays in
                    ' place, but the upload is still rejected.
                    If pResutCode = EnumClass.FileControlResultCode.VirusFound Then
                        File.Delete(strArchivePath)
                        IsDeleted = True
                    End If
                    InsertFileControlHistory(pFileName, FileHash, pProcessType, strArchivePath, pPassingLevel, pUserId, pIpAddress, pAppServerName, pResutCode, pRefNo)
                    Return False
                Else
                    IsDeleted = False
                End If
            End If
            If ExtensionChecking = True Then

                ' Takes the text after the last backslash, then the text after the last dot.
                ' C:\docs\scan.PDF gives PDF, archive.tar.gz gives gz, and a name with no dot
                ' fails outright.
                Dim Extarr As String() = pFileName.Split("\")
                Dim Filename1 As String = Extarr(pFileName.Split("\").Length - 1)

                If Filename1.Split(".").Length > 1 Then
                    extn = Filename1.Split(".")(Filename1.Split(".").Length - 1)
                    IsExtensionCheckingFailed = False
                Else
                    IsExtensionCheckingFailed = True

                End If
                If Not IsExtensionCheckingFailed Then 'If No Extension Found No Need to Check 
                    ' Assumes failure until one entry of the pipe-separated Extension list matches
                    ' case-insensitively; for example, PDF matches the list pdf|jpg.
                    IsExtensionCheckingFailed = True
                    strStrArray = Extension.Split("|")
                    For i As Integer = 0 To strStrArray.Length - 1
                        If extn.ToUpper = strStrArray(i).ToUpper Then
                            IsExtensionCheckingFailed = False
                            Exit For
                        End If
                    Next
                End If
                If IsExtensionCheckingFailed = True Then
                    IsExtensionCheckingFailed = True
                    pResutCode = EnumClass.FileControlResultCode.ExtensionChangeFound
                    File.Delete(strArchivePath)
                    IsDeleted = True
                    InsertFileControlHistory(pFileName, FileHash, pProcessType, strArchivePath, pPassingLevel, pUserId, pIpAddress, pAppServerName, pResutCode, pRefNo)
                    Return False
                Else
                    IsExtensionCheckingFailed = False
                End If
            End If
            If SizeChecking = True Then

                ' ValidSize is in kilobytes: 500 allows up to 512000 bytes, so a 600000-byte file
                ' fails. A missing or non-numeric size reads as 0, which rejects any non-empty
                ' file when size checking is on.
                If pPostedFile.Length > Val(ValidSize) * 1024 Then
                    IsSizeCheckingFailed = True
                    pResutCode = EnumClass.FileControlResultCode.SizeExceddFound
                    File.Delete(strArchivePath)
                    IsDeleted = True
                    InsertFileControlHistory(pFileName, FileHash, pProcessType, strArchivePath, pPassingLevel, pUserId, pIpAddress, pAppServerName, pResutCode, pRefNo)
                    Return False
                Else
                    IsSizeCheckingFailed = False
                End If
            End If
            If DuplicateChecking = True Then
                ' Counts earlier history rows with the same hash that were accepted (IsProcessed =
                ' 1); rejected attempts are not counted. A duplicate keeps its archived file and
                ' still gets a history row.
                strSQL = " Select count(srno) from FileControlHistory where FileHash = '" & FileHash & "' and IsProcessed = 1"
                If ExecuteScalar(strSQL, True) > 0 Then
                    IsDuplicate = True
                    pResutCode = EnumClass.FileControlResultCode.DuplicateFileFound
                    InsertFileControlHistory(pFileName, FileHash, pProcessType, strArchivePath, pPassingLevel, pUserId, pIpAddress, pAppServerName, pResutCode, pRefNo)
                    Return False
                End If
            End If
            ' Success is recorded with result code NoRealseFound before the archived file is
            ' passed to clsFunctions.EncryptFile.
            IsProcessed = True
            pResutCode = EnumClass.FileControlResultCode.NoRealseFound
            InsertFileControlHistory(pFileName, FileHash, pProcessType, strArchivePath, pPassingLevel, pUserId, pIpAddress, pAppServerName, pResutCode, pRefNo)
            clsGeneral = New clsFunctions
            clsGeneral.EncryptFile(strArchivePath)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateUploadFile", gModuleName, True)
        Finally
            ' Runs on every exit path, including the early returns after a failed check.
            clsGeneral = Nothing
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Writes one audit row built from the arguments and the outcome flag fields. It only runs for
    ''' SQL Server; for other DBType values nothing is recorded and no error is raised.
    ''' </summary>
    Private Sub InsertFileControlHistory(ByVal pFileName As String, ByVal pFileHash As String, ByVal pProcessType As EnumClass.UploadProcessType,
                                         ByVal pArchivalPath As String, ByVal pPassingLevel As Integer, ByVal pUserId As Integer, ByVal pIpAddress As String, ByVal pAppServerName As String, ByVal pFileControlRealseCode As EnumClass.FileControlResultCode, ByVal pRefNo As String)
        Dim strSQL As String = ""
        Try


            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' UploadDate is the server's local time formatted as MM/dd/yyyy HH:mm:ss. Text
                ' values have single quotes doubled, and Status is always written as 0.
                strSQL = "Insert into FileControlHistory  (UploadDate,FileName,FileHash,ProcessType,IsFileAccessChecking,IsVirusInfected,IsDeleted, " & _
                        " IsExtensionCheckingFailed,IsDuplicate,IsSizeCheckingFailed,IsProcessed,ArchivalPath, " & _
                        " PassingLevel,UserId,IpAddress,Status,appservername,RefNo)  values (  '" & Date.Now.ToString("MM/dd/yyyy HH:mm:ss") & "', " & _
                        " '" & Replace(pFileName, "'", "''") & "'," & _
                        " '" & pFileHash & "'," & _
                        " " & Val(pProcessType) & "," & _
                         " " & IIf(IsFileAccessChecking, 1, 0) & "," & _
                        " " & IIf(IsVirusInfected, 1, 0) & "," & _
                        " " & IIf(IsDeleted, 1, 0) & "," & _
                        " " & IIf(IsExtensionCheckingFailed, 1, 0) & "," & _
                        " " & IIf(IsDuplicate, 1, 0) & "," & _
                        " " & IIf(IsSizeCheckingFailed, 1, 0) & "," & _
                        " " & IIf(IsProcessed, 1, 0) & "," & _
                        " '" & Replace(pArchivalPath, "'", "''") & "'," & _
                        " " & pPassingLevel & "," & _
                        " " & pUserId & "," & _
                        " '" & Replace(pIpAddress, "'", "''") & "',0," & _
                        " '" & Replace(pAppServerName, "'", "''") & "', " & _
                        " '" & Replace(pRefNo, "'", "''") & "')"
                ExecuteScalar(strSQL, True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertFileControlHistory", gModuleName, True)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the MD5 digest as 32 uppercase hex characters, made by removing the hyphens that
    ''' BitConverter places between byte pairs.
    ''' </summary>
    Private Function GetFileHashing(ByVal pPostedFile As Byte()) As String
        Dim x As Byte()
        Try
            Dim provider As New MD5CryptoServiceProvider()
            x = provider.ComputeHash(pPostedFile)
            GetFileHashing = BitConverter.ToString(x).Replace("-", "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFileHashing", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Runs the command-line scanner on the saved file and parses its standard output. It returns
    ''' True for an infection or a missing scanner, with pResultCode telling them apart. It returns
    ''' False when the scanner reports zero infected files or prints no FilesInfected line.
    ''' </summary>
    Private Function VirusFound(ByVal pFileName As String, ByRef pResultCode As EnumClass.FileControlResultCode) As Boolean
        Dim reader As TextReader = Nothing
        Dim myProcess As New Diagnostics.Process
        Dim strFilePath As String = "C:\Program Files\McAfee\VirusScan Enterprise\csscan.exe"
        Try
            ' Tries the 64-bit Program Files folder first, then the x86 folder.
            If Not IO.File.Exists(strFilePath) Then
                strFilePath = "C:\Program Files (x86)\McAfee\VirusScan Enterprise\csscan.exe"
            End If
            If Not File.Exists(strFilePath) Then
                pResultCode = EnumClass.FileControlResultCode.AntiVirusInstallationProblem
                Return True
            End If
            myProcess.StartInfo.RedirectStandardOutput = True
            myProcess.StartInfo.UseShellExecute = False
            myProcess.StartInfo.FileName = strFilePath
            ' Quotes the path so a name containing spaces reaches the scanner as one argument.
            myProcess.StartInfo.Arguments = """" & pFileName & """"
            myProcess.Start()

            ' All output is read before WaitForExit so the scanner cannot block on a full output
            ' pipe while this thread waits for it to exit.
            reader = New StringReader(myProcess.StandardOutput.ReadToEnd())
            myProcess.WaitForExit()

            Dim resultLine As String

            While reader.Peek <> -1
                resultLine = reader.ReadLine
                If (InStr(resultLine, "FilesInfected") <> 0) Then
                    ' Takes the number after the first colon: a line ending in : 0 means clean,
                    ' and : 2 means infected.
                    If Val(resultLine.Split(":")(1)) = 0 Then
                        VirusFound = False
                        Exit While
                    End If
                    pResultCode = EnumClass.FileControlResultCode.VirusFound
                    VirusFound = True
                    Exit While

                End If

            End While

            reader.Close()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "VirusFound", gModuleName, True)
        Finally
            myProcess.Dispose()
            myProcess = Nothing
            If Not reader Is Nothing Then
                reader.Dispose()
                reader = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Replaces the extension rule for a process type by deleting and reinserting it. The insert
    ''' lists no columns, so it relies on the table order process type, extension list, size.
    ''' pExtension uses the pipe-separated form that ValidateUploadFile splits, and pSize is in
    ''' kilobytes.
    ''' </summary>
    Public Function SetExtensionParameter(ByVal pProcessType As EnumClass.UploadProcessType, ByVal pExtension As String, ByVal pSize As Integer) As Boolean
        Dim strSQL As String = ""
        Try
            strSQL = "Delete from ValidExtension where ProcessType = " & pProcessType & ""
            ExecuteQuery(strSQL, True, 180)
            strSQL = "Insert into ValidExtension values (" & pProcessType & ",'" & Replace(pExtension, "'", "''") & "'," & pSize & ")"
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetExtensionParameter", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Replaces the checking flags for a process type with delete-then-insert, storing each Boolean
    ''' as 1 or 0.
    ''' </summary>
    Public Function SetFileUploadParameter(ByVal pProcessType As EnumClass.UploadProcessType, ByVal pExtensionChecking As Boolean, ByVal pSizeChecking As Boolean, ByVal pDuplicateChecking As Boolean, ByVal pFileAccessChecking As Boolean, ByVal pVirusChecking As Boolean, ByVal pArchivePath As String) As Boolean
        Dim strSQL As String = ""
        Try
            strSQL = "Delete from FileCheckingParameter where ProcessType = " & pProcessType & ""
            ExecuteQuery(strSQL, True, 180)
            strSQL = "Insert into FileCheckingParameter  (ProcessType,FileAccessChecking,VirusChecking,ExtensionChecking,SizeChecking,DuplicateChecking,ArchivePath)  values (" & pProcessType & "," & _
            IIf(pFileAccessChecking, 1, 0) & "," & _
            IIf(pVirusChecking, 1, 0) & "" & "," & _
            IIf(pExtensionChecking, 1, 0) & "," & _
            IIf(pSizeChecking, 1, 0) & ", " & _
            " " & IIf(pDuplicateChecking, 1, 0) & ",'" & Replace(pArchivePath, "'", "''") & "')"
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetFileUploadParameter", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns False and leaves pExtension and pSize unchanged when no rule exists. A null
    ''' extension becomes empty, and a non-numeric size becomes 0.
    ''' </summary>
    Public Function GetExtensionParameter(ByVal pProcessType As EnumClass.UploadProcessType, ByRef pExtension As String, ByRef pSize As Integer) As Boolean
        Dim strSQL As String = ""
        Dim dt As New DataTable
        Try


            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSQL = "Select Extension,Size1 from ValidExtension where ProcessType = " & pProcessType & ""
            Else
                strSQL = "Select Extension,Size from ValidExtension where ProcessType = " & pProcessType & ""

            End If
            dt = OpenDataTable(strSQL, "", True)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                pExtension = IIf(IsDBNull(dt.Rows(0)("Extension")), "", dt.Rows(0)("Extension"))
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    pSize = IIf(Not IsNumeric(dt.Rows(0)("Size1")), 0, dt.Rows(0)("Size1"))
                Else
                    pSize = IIf(Not IsNumeric(dt.Rows(0)("Size")), 0, dt.Rows(0)("Size"))
                End If
                GetExtensionParameter = True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetExtensionParameter", gModuleName, True)
        Finally
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Reads the flags back: a non-numeric column gives 0, which converts to False, and any nonzero
    ''' number converts to True. Returns False without touching the ByRef outputs when the process
    ''' type has no row.
    ''' </summary>
    Public Function GettFileUploadParameter(ByVal pProcessType As EnumClass.UploadProcessType, ByRef pExtensionChecking As Boolean, ByRef pSizeChecking As Boolean, ByRef pDuplicateChecking As Boolean, ByRef pFileAccessChecking As Boolean, ByRef pVirusChecking As Boolean, ByRef pArchivePath As String) As Boolean
        Dim strSQL As String = ""
        Dim dt As New DataTable
        Try


            strSQL = "Select ProcessType,FileAccessChecking,VirusChecking,ExtensionChecking, " & _
            " SizeChecking,DuplicateChecking,ArchivePath from FileCheckingParameter " & _
            " where ProcessType = " & pProcessType & ""
            dt = OpenDataTable(strSQL, "", True)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                pExtensionChecking = IIf(Not IsNumeric(dt.Rows(0)("ExtensionChecking")), 0, dt.Rows(0)("ExtensionChecking"))
                pSizeChecking = IIf(Not IsNumeric(dt.Rows(0)("SizeChecking")), 0, dt.Rows(0)("SizeChecking"))
                pDuplicateChecking = IIf(Not IsNumeric(dt.Rows(0)("DuplicateChecking")), 0, dt.Rows(0)("DuplicateChecking"))
                pFileAccessChecking = IIf(Not IsNumeric(dt.Rows(0)("FileAccessChecking")), 0, dt.Rows(0)("FileAccessChecking"))
                pVirusChecking = IIf(Not IsNumeric(dt.Rows(0)("VirusChecking")), 0, dt.Rows(0)("VirusChecking"))
                pArchivePath = IIf(IsDBNull(dt.Rows(0)("ArchivePath")), "", dt.Rows(0)("ArchivePath"))

                GettFileUploadParameter = True

            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GettFileUploadParameter", gModuleName, True)
        Finally
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Function

End Class
