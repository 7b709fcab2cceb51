Imports System.Data
Imports System.IO
Imports System.Reflection
Imports Solroza.Banking.CBS.CBSData

' DataCommon reads DBTYPE and DBCONNFILEPATH from the host program's config file and the
' connection string from the encrypted cbsdbconn.txt that DBConn saves. Each case runs DataCommon
' in its own application domain with its own config file, as a host program would. No database
' server runs here, so opening fails and the tests look at the connection DataCommon built.
Public Class DataCommonTests

    Private Const CONNSTRING As String = "Server=localhost;database=CBS;User ID=cbsuser;Password= secret;Pooling=True;Max Pool Size=200;Application Name=iCBSNET;Connect Timeout=1"

    ' Runs inside the host domain: returns the error, the connection's type name and its string.
    Public Class HostProbe
        Inherits MarshalByRefObject
        Public Function TryOpen() As String()
            Dim db As New DataCommon
            Try
                db.getConnObj()
                Return {"", "", ""}
            Catch ex As Exception
                Dim conn As Common.DbConnection = CType(GetType(DataCommon).GetField("Conn", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(db), Common.DbConnection)
                If conn Is Nothing Then Return {ex.Message, "", ""}
                Return {ex.Message, conn.GetType().Name, conn.ConnectionString}
            End Try
        End Function
    End Class

    ' Saves the file as frmDBConn.btnSave_Click does (Unicode text, encrypted in place, under
    ' "<folder>\cbsdbconn.txt"), writes the host's config and opens DataCommon there.
    Private Shared Function OpenInHost(ByVal sDBType As String, ByVal bSaveFile As Boolean, ByRef sDir As String) As String()
        sDir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        If bSaveFile Then
            Dim sFile As String = sDir & "\" & "cbsdbconn.txt"
            File.WriteAllBytes(sFile, System.Text.Encoding.Unicode.GetBytes(CONNSTRING))
            Call New Solroza.General.clsFunctions().EncryptFile(sFile)
        End If
        Dim sConfig As String = Path.Combine(sDir, "host.config")
        Call <configuration><appSettings>
                 <add key="DBTYPE" value=<%= sDBType %>/>
                 <add key="DBCONNFILEPATH" value=<%= sDir %>/>
             </appSettings></configuration>.Save(sConfig)
        Dim dom As AppDomain = AppDomain.CreateDomain("host", Nothing, New AppDomainSetup With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = sConfig})
        Try
            Return CType(dom.CreateInstanceAndUnwrap(GetType(HostProbe).Assembly.FullName, GetType(HostProbe).FullName), HostProbe).TryOpen()
        Finally
            AppDomain.Unload(dom)
        End Try
    End Function

    <Fact>
    Public Sub TheFileDBConnSavesIsTheConnectionStringDataCommonOpens()
        Dim r As String() = OpenInHost("MSSQL", True, Nothing)
        Assert.Equal("SqlConnection", r(1))
        Assert.Equal(CONNSTRING, r(2))
    End Sub

    <Theory>
    <InlineData("oracle", "OracleConnection")>
    <InlineData("DB2", "OleDb")>
    <InlineData("MYSQL", "OdbcConnection")>
    <InlineData("Sybase", "SqlConnection")>
    Public Sub DBTypeSettingPicksTheConnectionKind(ByVal sDBType As String, ByVal sConnKind As String)
        ' Mono has no OleDb: there the DB2 case fails in New OleDbConnection with an error naming it.
        Dim r As String() = OpenInHost(sDBType, True, Nothing)
        Assert.Contains(sConnKind, r(1) & " " & r(0))
    End Sub

    <Fact>
    Public Sub MissingConnectionFileGivesNotFound()
        Dim sDir As String = Nothing
        Dim r As String() = OpenInHost("MSSQL", False, sDir)
        Assert.Equal(sDir & "\cbsdbconn.txt not found", r(0))
    End Sub

End Class
