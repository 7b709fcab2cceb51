' Gives access to upload-file checking and to per-process-type settings: allowed extension and
' size, which checks are switched on, and an archive path. Each setting has a Set method that
' stores it and a Get method that reads it back into ByRef arguments.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Each method creates a fresh data object, passes its arguments through unchanged and wraps any
''' failure with LANVOVEXError. The Boolean result comes straight from the data layer.
''' </summary>
Public Class bFileUploadValidationControl
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bFxPolicyParameter"
    ''' <summary>
    ''' The posted file arrives as a byte array. pResutCode is ByRef, so the result code set by the
    ''' data layer reaches the caller along with the Boolean.
    ''' </summary>
    Public Function ValidateUploadFile(ByVal pProcessType As UploadProcessType, ByVal pPostedFile As Byte(), ByVal pPassingLevel As Integer, ByVal pUserId As Integer, ByVal pIpAddress As String, ByVal pAppServerName As String, ByRef pResutCode As EnumClass.FileControlResultCode, ByVal pRefNo As String, ByVal pFileName As String, ByVal pViewerPath As String) As Boolean
        Dim ldata As dFileUploadValidationControl
        Try
            ldata = New dFileUploadValidationControl
            Return ldata.ValidateUploadFile(pProcessType, pPostedFile, pPassingLevel, pUserId, pIpAddress, pAppServerName, pResutCode, pRefNo, pFileName, pViewerPath)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", gModuleName)
        Finally
            ldata = Nothing
        End Try
    End Function
    ''Extension Parameter 
    Public Function SetExtensionParameter(ByVal pProcessType As EnumClass.UploadProcessType, ByVal pExtension As String, ByVal pSize As Integer) As Boolean
        ' Stores one extension and size pair for the given process type.
        Dim ldata As dFileUploadValidationControl
        Try
            ldata = New dFileUploadValidationControl
            Return ldata.SetExtensionParameter(pProcessType, pExtension, pSize)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "SetExtensionParameter", gModuleName)
        Finally
            ldata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Stores the five check switches and the archive path for one process type.
    ''' </summary>
    Public Function SetFileUploadParameter(ByVal pProcessType As EnumClass.UploadProcessType, ByVal pExtensionChecking As Boolean, ByVal pSizeChecking As Boolean, ByVal pDuplicateChecking As Boolean, ByVal pFileAccessChecking As Boolean, ByVal pVirusChecking As Boolean, ByVal pArchivePath As String) As Boolean
        Dim ldata As dFileUploadValidationControl
        Try
            ldata = New dFileUploadValidationControl
            Return ldata.SetFileUploadParameter(pProcessType, pExtensionChecking, pSizeChecking, pDuplicateChecking, pFileAccessChecking, pVirusChecking, pArchivePath)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "SetFileUploadParameter", gModuleName)
        Finally
            ldata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The values are returned through the ByRef arguments, so callers must pass variables rather
    ''' than literals to receive them.
    ''' </summary>
    Public Function GetExtensionParameter(ByVal pProcessType As EnumClass.UploadProcessType, ByRef pExtension As String, ByRef pSize As Integer) As Boolean
        Dim ldata As dFileUploadValidationControl
        Try
            ldata = New dFileUploadValidationControl
            Return ldata.GetExtensionParameter(pProcessType, pExtension, pSize)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetExtensionParameter", gModuleName)
        Finally
            ldata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the five switches and the archive path back into the ByRef arguments, in the same
    ''' order as SetFileUploadParameter takes them.
    ''' </summary>
    Public Function GettFileUploadParameter(ByVal pProcessType As EnumClass.UploadProcessType, ByRef pExtensionChecking As Boolean, ByRef pSizeChecking As Boolean, ByRef pDuplicateChecking As Boolean, ByRef pFileAccessChecking As Boolean, ByRef pVirusChecking As Boolean, ByRef pArchivePath As String) As Boolean
        Dim ldata As dFileUploadValidationControl
        Try
            ldata = New dFileUploadValidationControl
            Return ldata.GettFileUploadParameter(pProcessType, pExtensionChecking, pSizeChecking, pDuplicateChecking, pFileAccessChecking, pVirusChecking, pArchivePath)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GettFileUploadParameter", gModuleName)
        Finally
            ldata = Nothing
        End Try
    End Function
End Class
