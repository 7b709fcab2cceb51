Imports System.Data
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' The web service in its ASP.NET host, started the way the README starts it, on this machine's loopback.
Public Class BrivoToTests

    ' A free port whose next port (serve.sh's FastCGI port) is free too: the open connections of the
    ' tests before hold ephemeral ports, and a FastCGI host that can't bind its port leaves nginx at 502.
    Private Shared Function FreePort() As Integer
        Do
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            Dim p As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
            Dim n As New TcpListener(IPAddress.Loopback, p + 1)
            Try
                n.Start()
                n.Stop()
                Return p
            Catch ex As SocketException
            Finally
                l.Stop()
            End Try
        Loop
    End Function

    ' Starts serve.sh beside the site folder, waits for the WSDL and hands the service's address to the call.
    Private Shared Sub Serve(ByVal sScript As String, ByVal pCall As Action(Of WebClient, String, String))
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
                    pCall(wc, sBase, sWsdl)
                End Using
            Finally
                Process.Start("kill", "-TERM " & host.Id).WaitForExit()
                host.WaitForExit(10000)
            End Try
        End Using
    End Sub

    Private Shared ReadOnly Site As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "BrivoTo"))

    <Fact>
    Public Sub HelloWorldIsAnsweredThroughTheHost()
        Serve(Path.Combine(Site, "serve.sh"), Sub(wc, sBase, sWsdl)
                                                  Assert.Contains("HelloWorld", sWsdl)
                                                  Assert.Contains(">Hello World<", wc.DownloadString(sBase & "/HelloWorld"))
                                              End Sub)
    End Sub

    ' An inward RTGS/NEFT file of two rows, one to an SB account and one to a loan account, posted
    ' through the web method in the host (both legs of each row, rows flagged, the loan row split by
    ' FillLoanInfo); a second call finds nothing.
    ' The host runs from a copy of the site with the client's connection file and the RTGS settings.
    Private Const FileID As Integer = 2801
    Private Const InHead As Double = 9999001002801
    Private Const PoolHead As Double = 9999001002802
    ' The file is posted at a branch of its own (its cash-scroll legs stay out of other tests' transfer batches).
    Private Const Br As Integer = 1028
    ' Kept in the client's application domain between its two scenarios.
    Private Shared sUtr As String
    Private Shared dblSb, dblLoan As Double
    Private Shared decIn0, decPool0, decFile As Decimal

    <Fact>
    Public Sub AnInwardFileIsPostedThroughTheHostOnce()
        Client.Run(AddressOf InwardFileScenario)
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "brivoto" & Guid.NewGuid().ToString("N"))
        My.Computer.FileSystem.CopyDirectory(Path.Combine(Site, "src"), Path.Combine(sDir, "src"))
        File.Copy(Path.Combine(Site, "serve.sh"), Path.Combine(sDir, "serve.sh"))
        Dim sConn As String = Path.Combine(sDir, "src", "cbsdbconn.txt")
        File.WriteAllBytes(sConn, Text.Encoding.Unicode.GetBytes("Server=127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "1433") & ";database=cbs;User ID=cbsuser;Password= cbs#2026;Pooling=True;Max Pool Size=200;Application Name=iCBSNET"))
        Call New Solroza.General.clsFunctions().EncryptFile(sConn)
        Dim config As XDocument = XDocument.Load(Path.Combine(sDir, "src", "Web.config"))
        config.Root.Element("appSettings").Add(<add key="RTGSBranchCode" value=<%= Br %>/>, <add key="RTGSPoolAc" value=<%= PoolHead %>/>)
        config.Save(Path.Combine(sDir, "src", "Web.config"))
        Dim post = Function(wc As WebClient, sBase As String) As XElement
                       wc.Headers("Content-Type") = "text/xml; charset=utf-8"
                       wc.Headers("SOAPAction") = """http://tempuri.org/PostInwardFile"""
                       Dim sBody As String = wc.UploadString(sBase, "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><PostInwardFile xmlns=""http://tempuri.org/""><pFileID>" & FileID & "</pFileID><rpTDBatchNo>0</rpTDBatchNo></PostInwardFile></soap:Body></soap:Envelope>")
                       Return XElement.Parse(sBody).Descendants("{http://tempuri.org/}PostInwardFileResponse").Single()
                   End Function
        Try
            Serve(Path.Combine(sDir, "serve.sh"), Sub(wc, sBase, sWsdl)
                                                      Dim first As XElement = post(wc, sBase)
                                                      Assert.Equal("true", first.Element("{http://tempuri.org/}PostInwardFileResult").Value)
                                                      ' The file's batch, for the client to read its pair of legs (Cr inward head, Dr pool head).
                                                      Environment.SetEnvironmentVariable("BRIVOTO_BATCH", first.Element("{http://tempuri.org/}rpTDBatchNo").Value)
                                                      Assert.Equal("false", post(wc, sBase).Element("{http://tempuri.org/}PostInwardFileResult").Value)
                                                  End Sub)
        Finally
            Directory.Delete(sDir, True)
        End Try
        Client.Run(AddressOf PostedScenario)
    End Sub

    ' The heads, the incoming GL in the currency, an SB and a loan account, and the file's two rows (as the
    ' missing import screen enters them: no class of the library writes RTGSNEFTInTrn).
    Private Shared Sub InwardFileScenario()
        CreatePostingProcedures()
        CopyBranch(Br, "J28 BRANCH", "J28")
        OpenHead(InHead, "RTGS INWARD", Br)
        OpenHead(PoolHead, "RTGS POOL", Br)
        Dim inr As New bCurrency
        Assert.True(inr.GetRecord("INR"))
        If inr.RTGSInAcNo <> CLng(InHead) Then
            inr.RTGSInAcNo = CLng(InHead)
            Assert.True(inr.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        decIn0 = Balance(InHead, True) : decPool0 = Balance(PoolHead, True)
        dblSb = OpenAccountAt(Br, "NEHA JOSHI", 10, NewCustomer(Br, "NEHA JOSHI", "MS"), 0)
        dblLoan = OpenAccountAt(Br, "NEHA JOSHI", 50, NewCustomer(Br, "NEHA JOSHI", "MS"), 0)
        ' The loan's details, from which the posting splits its repayment (FillLoanInfo).
        Assert.True(New bLoanDetails With {.Acno = dblLoan, .BranchCode = Br, .Principle = 18000D, .NumberOfInst = 12, .InstFrequency = 1,
            .InstallmentType = 1, .InstalmentAmount = 1500D, .FirstInstDate = #1/14/2027#, .NextInstDate = #1/14/2027#,
            .LoanMaturityDate = #12/14/2027#}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        sUtr = "UTR" & Now.ToString("HHmmssfff")
        Dim db As New Db
        Dim dt As DataTable = db.Table("SELECT * FROM RTGSNEFTInTrn WHERE FileID = 0", "RTGSNEFTInTrn")
        For Each ac As Double In {dblSb, dblLoan}
            Dim r As DataRow = dt.NewRow()
            r("FileID") = FileID : r("FileBatchId") = "B" & FileID : r("TrnRefNo") = sUtr & If(ac = dblSb, "S", "L")
            r("Acno") = ac.ToString() : r("UpdAcNo") = ac : r("Name") = "NEHA JOSHI" : r("Amount") = 1500D
            r("SenderIFSC") = "J14B0000001" : r("SenderName") = "KIRAN TRADERS" : r("VoucherPosted") = 0
            dt.Rows.Add(r)
        Next
        db.Save(dt)
        ' The call posts every row of the file not yet posted (a run whose host never answered leaves its rows).
        decFile = CDec(db.Table("SELECT SUM(Amount) AS Amount FROM RTGSNEFTInTrn WHERE VoucherPosted = 0 AND FileID = " & FileID, "RTGSNEFTInTrn").Rows(0)("Amount"))
    End Sub

    ' The file's pair in the batch the call gave, its heads moved; each row flagged with its batch, and its two legs: Dr the
    ' account, Cr the pool head.
    Private Shared Sub PostedScenario()
        Dim pair As DataTable = New Db().Table("SELECT AcNo FROM DailyTransactions WHERE TDBatchNumber = " & CInt(Environment.GetEnvironmentVariable("BRIVOTO_BATCH")) & " AND Particulars = 'RTGS : Batch B" & FileID & "' ORDER BY AcNo", "RTGSNEFTInTrn")
        Assert.Equal({InHead, PoolHead}, pair.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("AcNo"))).ToArray())
        ' The pair goes in passed and moves its heads: the inward head credited, the pool debited with the file's total
        ' (3000 for this run's rows; the rows' legs wait for their pass).
        Assert.True(decFile >= 3000D)
        Assert.Equal(decIn0 + decFile, Balance(InHead, True))
        Assert.Equal(decPool0 - decFile, Balance(PoolHead, True))
        Dim rows As DataTable = New Db().Table("SELECT * FROM RTGSNEFTInTrn WHERE FileID = " & FileID & " AND TrnRefNo LIKE '" & sUtr & "%'", "RTGSNEFTInTrn")
        Assert.Equal(2, rows.Rows.Count)
        For Each r As DataRow In rows.Rows
            Assert.Equal(1, CInt(r("VoucherPosted")))
            Dim legs As DataTable = New Db().Table("SELECT AcNo, CrDr, Amount FROM DailyTransactions WHERE TDBatchNumber = " & r("TDBatchNumber") & " AND Particulars LIKE '%UTR " & r("TrnRefNo") & "'", "RTGSNEFTInTrn")
            Assert.Equal(2, legs.Rows.Count)
            Assert.Equal(CDbl(r("UpdAcNo")), CDbl(legs.Select("AcNo <> " & PoolHead)(0)("AcNo")))
        Next
        ' The loan row goes as a loan voucher with its split (nothing due yet: charges, penal and interest 0,
        ' all 1500 to principal) in the voucher's special particulars.
        Dim spl As DataTable = New Db().Table("SELECT d.VoucherType, t.MOFParticulars, t.MOFAmount FROM DailyTransactions d JOIN TrnSpl t ON t.TrnNo = d.Auto AND t.TrnDate = d.TrnDate AND t.BranchCode = d.BranchCode WHERE d.AcNo = " & dblLoan, "RTGSNEFTInTrn")
        Assert.Equal(1, spl.Rows.Count)
        Assert.Equal(CInt(EnumClass.VoucherTypesEnum.Loan), CInt(spl.Rows(0)("VoucherType")))
        Assert.Equal({0D, 0D, 0D, 1500D}, CStr(spl.Rows(0)("MOFParticulars")).Split("|"c).Skip(5).Take(4).Select(Function(v) CDec(v)).ToArray())
        Assert.Equal(1500D, CDec(spl.Rows(0)("MOFAmount")))
    End Sub

    ' A loan whose charges, penal and interest outstanding are each below the row's amount but
    ' together above it. The heads take the amount in order (charges 600, penal 500, interest the 400 left)
    ' and principal gets 0, not the negative rest of 1500 - 1800.
    Private Const SplitFileID As Integer = 6201
    Private Shared dblSplitLoan As Double

    <Fact>
    Public Sub ALoanRowsSplitStaysWithinItsAmount()
        Client.Run(AddressOf SplitFileScenario)
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "brivoto" & Guid.NewGuid().ToString("N"))
        My.Computer.FileSystem.CopyDirectory(Path.Combine(Site, "src"), Path.Combine(sDir, "src"))
        File.Copy(Path.Combine(Site, "serve.sh"), Path.Combine(sDir, "serve.sh"))
        Dim sConn As String = Path.Combine(sDir, "src", "cbsdbconn.txt")
        File.WriteAllBytes(sConn, Text.Encoding.Unicode.GetBytes("Server=127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "1433") & ";database=cbs;User ID=cbsuser;Password= cbs#2026;Pooling=True;Max Pool Size=200;Application Name=iCBSNET"))
        Call New Solroza.General.clsFunctions().EncryptFile(sConn)
        Dim config As XDocument = XDocument.Load(Path.Combine(sDir, "src", "Web.config"))
        config.Root.Element("appSettings").Add(<add key="RTGSBranchCode" value=<%= Br %>/>, <add key="RTGSPoolAc" value=<%= PoolHead %>/>)
        config.Save(Path.Combine(sDir, "src", "Web.config"))
        Try
            Serve(Path.Combine(sDir, "serve.sh"), Sub(wc, sBase, sWsdl)
                                                      wc.Headers("Content-Type") = "text/xml; charset=utf-8"
                                                      wc.Headers("SOAPAction") = """http://tempuri.org/PostInwardFile"""
                                                      Dim sBody As String = wc.UploadString(sBase, "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><PostInwardFile xmlns=""http://tempuri.org/""><pFileID>" & SplitFileID & "</pFileID><rpTDBatchNo>0</rpTDBatchNo></PostInwardFile></soap:Body></soap:Envelope>")
                                                      Assert.Equal("true", XElement.Parse(sBody).Descendants("{http://tempuri.org/}PostInwardFileResult").Single().Value)
                                                  End Sub)
        Finally
            Directory.Delete(sDir, True)
        End Try
        Client.Run(AddressOf SplitPostedScenario)
    End Sub

    ' The loan (debit interest indicator 2, so the heads are split) with its dues, and the file's one row to it.
    Private Shared Sub SplitFileScenario()
        CreatePostingProcedures()
        CopyBranch(Br, "J28 BRANCH", "J28")
        OpenHead(InHead, "RTGS INWARD", Br)
        OpenHead(PoolHead, "RTGS POOL", Br)
        Dim inr As New bCurrency
        Assert.True(inr.GetRecord("INR"))
        If inr.RTGSInAcNo <> CLng(InHead) Then
            inr.RTGSInAcNo = CLng(InHead)
            Assert.True(inr.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(Br, 50)
        ac.AcNo = If(last = 0, Br * 1000000000L + 50 * 1000000L + 1, last + 1)
        ac.BranchCode = Br : ac.AcType = 50 : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(50, "INR")
        ac.CustomerNumber = NewCustomer(Br, "RAVI MEHTA") : ac.Name = "RAVI MEHTA" : ac.AccountMaster.InterestIndDr = 2
        ac.OpeningDate = WorkingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0" : ac.ProcessOver = 1
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add), ac.ErrorStr)
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = Br
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        dblSplitLoan = ac.AcNo
        Assert.True(New bLoanDetails With {.Acno = dblSplitLoan, .BranchCode = Br, .Principle = 18000D, .NumberOfInst = 12, .InstFrequency = 1,
            .InstallmentType = 1, .InstalmentAmount = 1500D, .FirstInstDate = #1/14/2027#, .NextInstDate = #1/14/2027#,
            .LoanMaturityDate = #12/14/2027#, .DueCharges = 600D, .DuePenal = 500D, .DueInterest = 700D}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim db As New Db
        Dim dt As DataTable = db.Table("SELECT * FROM RTGSNEFTInTrn WHERE FileID = 0", "RTGSNEFTInTrn")
        Dim r As DataRow = dt.NewRow()
        r("FileID") = SplitFileID : r("FileBatchId") = "B" & SplitFileID : r("TrnRefNo") = "UTR" & Now.ToString("HHmmssfff") & "L"
        r("Acno") = dblSplitLoan.ToString() : r("UpdAcNo") = dblSplitLoan : r("Name") = "RAVI MEHTA" : r("Amount") = 1500D
        r("SenderIFSC") = "J14B0000001" : r("SenderName") = "KIRAN TRADERS" : r("VoucherPosted") = 0
        dt.Rows.Add(r)
        db.Save(dt)
    End Sub

    Private Shared Sub SplitPostedScenario()
        Dim spl As DataTable = New Db().Table("SELECT t.MOFParticulars FROM DailyTransactions d JOIN TrnSpl t ON t.TrnNo = d.Auto AND t.TrnDate = d.TrnDate AND t.BranchCode = d.BranchCode WHERE d.AcNo = " & dblSplitLoan, "RTGSNEFTInTrn")
        Assert.Equal(1, spl.Rows.Count)
        Assert.Equal({600D, 500D, 400D, 0D}, CStr(spl.Rows(0)("MOFParticulars")).Split("|"c).Skip(5).Take(4).Select(Function(v) CDec(v)).ToArray())
    End Sub

End Class
