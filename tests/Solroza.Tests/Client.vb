Imports System.IO

' The client program that is not part of this repository, as the job tests play it: an application
' domain of its own with a config as a client's (DBTYPE absent, DBCONNFILEPATH pointing at the
' cbsdbconn.txt that DBConn saves for the SQL Server stand-in started by stubs/SqlServer/run.sh;
' CBSPasswordType=2, as bUsers saves every password it takes in the form DoLogin checks under it).
' Each scenario runs there through the business classes; a failure comes back as its text.
Public NotInheritable Class Client

    Private Shared ReadOnly doms As New Dictionary(Of String, AppDomain)
    Private Shared ReadOnly gate As New Object

    Public Class Runner
        Inherits MarshalByRefObject
        Public Function Invoke(ByVal scenario As CrossAppDomainDelegate) As String
            Try
                scenario()
                Return Nothing
            Catch ex As Exception
                Return ex.ToString()
            End Try
        End Function
    End Class

    ' database: the stand-in's database the client logs in to (run.sh with CBS_DB creates another).
    Public Shared Sub Run(ByVal scenario As CrossAppDomainDelegate, Optional ByVal database As String = "cbs")
        Dim sError As String
        SyncLock gate
            If Not doms.ContainsKey(database) Then doms(database) = Create(database)
            sError = CType(doms(database).CreateInstanceAndUnwrap(GetType(Runner).Assembly.FullName, GetType(Runner).FullName), Runner).Invoke(scenario)
        End SyncLock
        If sError IsNot Nothing Then Throw New Xunit.Sdk.XunitException(sError)
    End Sub

    Private Shared Function Create(ByVal database As String) As AppDomain
        Dim sPort As String = If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "1433")
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "cbsclient" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        ' Saved as frmDBConn.btnSave_Click saves it for Core Banking.
        Dim sFile As String = sDir & "\cbsdbconn.txt"
        File.WriteAllBytes(sFile, System.Text.Encoding.Unicode.GetBytes("Server=127.0.0.1," & sPort & ";database=" & database & ";User ID=cbsuser;Password= cbs#2026;Pooling=True;Max Pool Size=200;Application Name=iCBSNET"))
        Call New Solroza.General.clsFunctions().EncryptFile(sFile)
        Dim sConfig As String = Path.Combine(sDir, "client.config")
        Call <configuration><appSettings>
                 <add key="DBCONNFILEPATH" value=<%= sDir %>/>
                 <add key="ErrorLogPath" value=<%= sDir %>/>
                 <add key="CBSPasswordType" value="2"/>
             </appSettings></configuration>.Save(sConfig)
        Return AppDomain.CreateDomain("client", Nothing, New AppDomainSetup With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = sConfig})
    End Function

End Class
