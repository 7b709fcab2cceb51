Imports System.Configuration
Imports System.Globalization

''' <summary>
''' Error wrapping for the data layer. The data classes call basGen.LANVOVEXError (or LANVOVEXError)
''' in every Catch; the fourth argument is False only where writing the log must be suppressed
''' (the error-log queries themselves).
''' </summary>
Public Module basGen

    ''' <summary>
    ''' Command timeout, in seconds, of the long day-begin/day-end queries (dNewDate); the heaviest pass twice it.
    ''' </summary>
    Public Const TransactionTimeOut As Short = 600

    Public Function LANVOVEXError(ByVal ex As Exception, ByVal pSource As String, ByVal pClassName As String, Optional ByVal pWriteLog As Boolean = True) As Exception
        If IsNothing(ex) Then Return Nothing
        Dim pErrMsg As String = ""
        Dim pInnerException As Exception = Nothing
        Try
            ' Logged only when asked and when ErrorLogPath is set; a failure while logging is ignored.
            If pWriteLog AndAlso (ConfigurationManager.AppSettings("ErrorLogPath") IsNot Nothing) AndAlso (ConfigurationManager.AppSettings("ErrorLogPath").Trim().Length > 0) Then
                pErrMsg = pClassName & "." & pSource & " --> " & ex.Source
                pInnerException = ex.InnerException
                While pInnerException IsNot Nothing
                    pErrMsg &= " --> " & pInnerException.Source
                    pInnerException = pInnerException.InnerException
                End While
                pErrMsg &= " --> " & ex.Message
                If Not String.IsNullOrEmpty(ex.StackTrace) AndAlso ex.StackTrace.Trim().Replace(vbCrLf, ";").Length > 0 Then
                    pErrMsg &= vbCrLf & ex.StackTrace.Trim().Replace(vbCrLf, ";")
                End If
                SaveErrorLog(pErrMsg)
            End If
        Catch ex1 As Exception
        End Try

        LANVOVEXError = New Exception(ex.Message, ex)
        LANVOVEXError.Source = pClassName & "." & pSource
    End Function

    ''' <summary>
    ''' Appends to &lt;ErrorLogPath&gt;\d&lt;ddMMyyyy&gt;.txt, one file per day.
    ''' </summary>
    Private Sub SaveErrorLog(ByVal strLog As String)
        Dim LoggingFileName As String
        LoggingFileName = ConfigurationManager.AppSettings("ErrorLogPath").TrimEnd("/"c, "\"c)
        LoggingFileName = LoggingFileName & "\d" & Date.Now.ToString("ddMMyyyy", New CultureInfo("en-US")) & ".txt"
        strLog = Date.Now.ToString("hh:mm:ss tt", New CultureInfo("en-US")) & vbCrLf & strLog & vbCrLf
        IO.File.AppendAllText(LoggingFileName, strLog)
    End Sub

End Module
