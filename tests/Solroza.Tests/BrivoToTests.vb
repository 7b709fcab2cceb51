Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

' The web service in its ASP.NET host, started the way the README starts it, on this machine's loopback.
Public Class BrivoToTests

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    <Fact>
    Public Sub HelloWorldIsAnsweredThroughTheHost()
        Dim sScript As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "002_BrivoTo", "serve.sh"))
        Dim iPort As Integer = FreePort()
        Using host As Process = Process.Start(New ProcessStartInfo("bash", $"""{sScript}"" {iPort}") With {.UseShellExecute = False})
            Try
                Dim sBase As String = $"http://127.0.0.1:{iPort}/AutoHighmark.asmx"
                Dim sWsdl As String = Nothing
                ' Straight to this machine's loopback, past any http_proxy of the environment (a proxy answers 502 for it).
                Using wc As New WebClient With {.Proxy = Nothing}
                    For i As Integer = 1 To 60
                        Try
                            sWsdl = wc.DownloadString(sBase & "?WSDL")
                            Exit For
                        Catch ex As WebException When i < 60
                            Threading.Thread.Sleep(1000)
                        End Try
                    Next
                    Assert.Contains("HelloWorld", sWsdl)
                    Assert.Contains(">Hello World<", wc.DownloadString(sBase & "/HelloWorld"))
                End Using
            Finally
                Process.Start("kill", "-TERM " & host.Id).WaitForExit()
                host.WaitForExit(10000)
            End Try
        End Using
    End Sub

End Class
