' Exposes an ASMX web service whose PostInwardFile method turns the unposted rows of one inward
' RTGS/NEFT file into vouchers. It first posts a summary pair between the incoming RTGS GL and the
' pool account, then one debit/credit pair per row. Calls are gated by a counter kept in the INR
' Currency row, which WSLocked reads and bumps. Some rows go to loan accounts, or to advances when
' the bank nature is BRISAREL; for those, FillLoanInfoCommon splits the amount into charges,
' penal, interest, NPA interest and principal and leaves the figures in the vs* fields, which
' sSaveDailyTrn packs into a bTrnSpl detail row. Each step logs to a daily text file through
' WriteLog, and most failures are logged and turned into False rather than thrown.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Configuration
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class Service1
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Data-access object shared by the methods. It supplies the working date, runs the counter
    ''' query and update in WSLocked, loads the RTGSNEFTInTrn and Currency rows, and marks rows
    ''' posted.
    ''' </summary>
    Private oData As New CBSData.dLoanDetails
    ''' <summary>
    ''' Separator between the 13 fields of the MOFParticulars string that sSaveDailyTrn builds for
    ''' each loan detail row.
    ''' </summary>
    Private ROWDELIMINATOR As String = "|"
    ''' <summary>
    ''' Split of the current row's repayment. FillLoanInfo or ShowExtraLoanDtl writes it,
    ''' ClearViewStateForLoan zeroes it, and sSaveDailyTrn reads it when building MOFParticulars.
    ''' Because the values live on the instance, they persist from one row to the next until
    ''' cleared.
    ''' </summary>
    Private vsCharges3 As Decimal
    Private vsInterest3 As Decimal
    Private vsPenal3 As Decimal
    Private vsPrincipal3 As Decimal
    ''' <summary>
    ''' Only the ShowExtraLoanDtl path sets this, so on the FillLoanInfo path it keeps the zero from
    ''' ClearViewStateForLoan.
    ''' </summary>
    Private vsReceivableNPAInt As Decimal


    <WebMethod()> _
    Public Function HelloWorld() As String
        Return "Hello World"
    End Function
    ''' <summary>
    ''' Posts the unposted inward RTGS/NEFT rows of one file (sSaveDailyTrn) on the working date of
    ''' the RTGS branch and counts the call; refused (False) while WSLocked(1) reports locked.
    ''' </summary>
    <WebMethod()> _
    Public Function PostInwardFile(ByVal pFileID As Integer, ByRef rpTDBatchNo As Double) As Boolean
        ' WSLocked(1) also returns True when its own query fails, so a database error refuses the
        ' call.
        If WSLocked(1) Then Return False
        ' The working date is taken for the branch in the RTGSBranchCode setting; Val makes a
        ' missing or non-numeric setting read as 0.
        PostInwardFile = sSaveDailyTrn(pFileID, CDate(oData.GetWorkingDate(Val(ConfigurationManager.AppSettings("RTGSBranchCode")))), rpTDBatchNo)
        ' The counter is bumped after every call that passed the check, whether posting succeeded
        ' or not. E.g. at 29 the call runs and the count becomes 30, so the next call is refused.
        WSLocked(2)
    End Function
    ''' <summary>
    ''' Appends one line (current time, a tab, the message) to Log\Log_ddMMyy.txt under the
    ''' service's folder, creating the folder on first use, so each day gets its own file. Any
    ''' failure is swallowed, so logging never breaks the caller.
    ''' </summary>
    Private Sub WriteLog(ByVal pMessage As String)
        Try
            Dim lDirectory, lFileName As String
            lDirectory = Server.MapPath(".") + "\Log"
            If My.Computer.FileSystem.DirectoryExists(lDirectory) = False Then
                My.Computer.FileSystem.CreateDirectory(lDirectory)
            End If
            lFileName = lDirectory + "\Log_" + Format(Now, "ddMMyy") + ".txt"
            My.Computer.FileSystem.WriteAllText(lFileName, Now.ToString & vbTab & pMessage & vbCrLf, True)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the value of the node right after the first element whose name matches NodeName,
    ''' ignoring case and surrounding spaces; for &lt;A&gt;5&lt;/A&gt; that is "5". When the
    ''' element's first child is not text, the value of whatever node follows is returned instead,
    ''' often blank. Returns "" when nothing matches; malformed XML throws, since nothing here
    ''' catches it.
    ''' </summary>
    Private Function GetNodeValue(ByVal XMLString As String, ByVal NodeName As String) As String
        GetNodeValue = ""
        Using reader As XmlReader = XmlReader.Create(New StringReader(XMLString))
            While reader.Read()
                If reader.NodeType = XmlNodeType.Element AndAlso reader.Name.ToUpper.Trim = NodeName.ToUpper.Trim Then
                    reader.Read()
                    GetNodeValue = reader.Value
                    Exit While
                End If
            End While
        End Using
    End Function
    ''' <summary>
    ''' Returns the full markup inside the first element whose name matches NodeName, ignoring case
    ''' and surrounding spaces, child elements included; "" when none matches.
    ''' </summary>
    Private Function ReadInnerXML(ByVal XMLString As String, ByVal NodeName As String) As String
        ReadInnerXML = ""
        Using reader As XmlReader = XmlReader.Create(New StringReader(XMLString))
            While reader.Read()
                If reader.NodeType = XmlNodeType.Element AndAlso reader.Name.ToUpper.Trim = NodeName.ToUpper.Trim Then
                    ReadInnerXML = reader.ReadInnerXml
                    Exit While
                End If
            End While
        End Using
    End Function
    ''' <summary>
    ''' XORs each character with the key character at the same position, cycling through the key.
    ''' The index expression relies on True being -1: when i Mod keyLen is 0 it adds keyLen. So with
    ''' a 5-character key, positions 1 to 5 use key characters 1 to 5 and position 6 uses character
    ''' 1 again.
    ''' </summary>
    Private Function EncryptString(ByVal pString As String) As String
        EncryptString = ""
        Try
            Dim ls_Key, ls_cmp As String
            ' With Int16 counters, a string longer than 32767 characters overflows; the Catch then
            ' returns "".
            Dim i, keyLen As Int16
            ls_Key = "YOUR_ENCRYPTION_KEY"
            keyLen = ls_Key.Length
            For i = 1 To pString.Length
                ls_cmp = Asc(Mid(ls_Key, i Mod keyLen - ((i Mod keyLen = 0) * keyLen), 1))
                EncryptString = EncryptString & Chr(CLng(Asc(Mid(pString, i, 1)) Xor ls_cmp))
            Next
        Catch ex As Exception
            EncryptString = ""
        End Try
    End Function
    ''' <summary>
    ''' Appends a fixed salt, hashes with SHA-512 over the system default ANSI encoding, and returns
    ''' the 64 hash bytes as 128 lowercase hex characters. Any failure returns "". The same input
    ''' always gives the same result.
    ''' </summary>
    Private Function CreateCheckSum(ByVal pString As String) As String
        Dim buffer1 As StringBuilder = New StringBuilder
        Dim buffer2 As StringBuilder = New StringBuilder

        Dim hash1 As Byte()
        Dim bytes As Byte
        Dim hashCalc As System.Security.Cryptography.SHA512
        Try
            Dim ByteString As Byte() = System.Text.Encoding.Default.GetBytes(pString & "YOUR_CHECKSUM_SALT")
            hashCalc = New System.Security.Cryptography.SHA512Managed
            ''''''''''''''''''''''''Hash computation of the incoming string ''''''''''''''''''''''''''
            hash1 = hashCalc.ComputeHash(ByteString)
            bytes = 0
            For Each bytes In hash1
                buffer2.Append(bytes.ToString("X2"))
            Next
        Catch
            Return ""
        End Try

        Return buffer2.ToString().ToLower()

    End Function

    ''' <summary>
    ''' Builds a numeric checksum from the XOR-encrypted string: each character's code squared,
    ''' times its zero-based position, summed. The first character is weighted by 0 and never
    ''' counts; e.g. encrypted "AB" gives 65²×0 + 66²×1 = 4356. An empty string, or a failed
    ''' encryption that returns "", yields "0".
    ''' </summary>
    Private Function CreateCheckSum1(ByVal pString As String) As String
        Dim lasc As Int16
        Dim strPos As Int32
        Dim lStr As Int64 = 0
        Dim lEncryptStr As String = ""
        Dim lstring As String = ""
        Try
            lEncryptStr = EncryptString(pString)
            'Create Unique CheckSum 
            For strPos = 0 To lEncryptStr.Length - 1
                lstring = lEncryptStr.Substring(strPos, 1)
                lasc = Asc(lstring)
                lStr = lStr + (lasc ^ 2) * (strPos)
            Next
            CreateCheckSum1 = lStr.ToString()
        Catch ex As Exception
            CreateCheckSum1 = ""
        End Try
    End Function
    ''' <summary>
    ''' Call counter kept in AuctionGLAcNo of the INR Currency row. With 1 it reads the count, NULL
    ''' as 0, and reports locked once the count reaches 30; any other value adds one to it. A failed
    ''' query reports locked, and a failed update is logged and also returns True, though
    ''' PostInwardFile ignores that result.
    ''' </summary>
    Private Function WSLocked(ByVal pQryOrUpd As Int16) As Boolean
        Dim lSql As String
        Try
            If pQryOrUpd = 1 Then
                lSql = "SELECT isnull(AuctionGLAcNo,0) FROM Currency Where Code = 'INR'"
                ' CShort makes a count above 32767 throw, which the Catch turns into locked.
                Dim lcount As Int16 = CShort(oData.executeSclarNew(lSql, True, 180))
                If lcount < 30 Then
                    Return False
                End If
                WriteLog("Error Code 1")
                Return True
            Else
                lSql = "UPDATE Currency SET AuctionGLAcNo = isnull(AuctionGLAcNo,0) + 1 Where Code = 'INR'"
                WriteLog("Trn Updated in Log")
                oData.executeQueryNew(lSql, True, 180)
            End If
        Catch ex As Exception
            WriteLog("WSLKErr :  " & ex.Message)
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Posts every unposted row of the file. First comes a summary pair for the total of all rows:
    ''' a credit to the incoming RTGS GL and a debit to the RTGSPoolAc account. Then each row gets a
    ''' debit to its UpdAcNo and a credit to the pool account, after which the row is marked
    ''' VoucherPosted with the working date and batch number. A failure in the summary pair skips
    ''' every row and returns False; a failure on one row is logged, that row stays unposted and the
    ''' loop goes on. True therefore means the loop finished, not that each row posted.
    ''' </summary>
    Private Function sSaveDailyTrn(ByVal pFileID As Integer, ByVal dWorkingDate As Date, ByRef rpTDBatchNo As Double) As Boolean
        Dim lSqlQry As String = ""
        Dim ldtOut, ldtLoanIn As DataTable
        Dim ldBusi As CBSProc.bDailyTransactions
        Dim AcBaseType As Enums.EnumClass.BaseTypeEnum
        Dim lTDBatchNo As Double
        Dim lScrollID As Double
        Dim lBranchCodePOFC As Integer
        Dim lUpdAcno As Long
        Dim lAmount As Double
        Dim lClearAcNo As Double
        Dim lLoanIntDetails As CBSProc.bTrnSpl
        Dim bytBankNature As EnumClass.BankNatureEnum
        ' Read once and used for every row to pick the BRISAREL advance path.
        bytBankNature = GetBankNature()
        lBranchCodePOFC = Val(ConfigurationManager.AppSettings("RTGSBranchCode"))
        lClearAcNo = Val(ConfigurationManager.AppSettings("RTGSPoolAc"))
        ' Only VoucherPosted = 0 rows are taken, so a row left unposted by an earlier call is
        ' picked up again by the next call for the same file.
        oData.OpenDataTable("SELECT * FROM RTGSNEFTInTrn WHERE VoucherPosted = 0 AND FileID = " & pFileID, ldtLoanIn, "", True)
        If ldtLoanIn.Rows.Count = 0 Then
            WriteLog("No records found for trn posting - SaveDailyTrn")
            Return False
        End If
        WriteLog("Starting Trn Posting")

        lSqlQry = "SELECT RTGSOutAcno,RTGSInAcNo from Currency WHERE CODE = 'INR'"
        oData.OpenDataTable(lSqlQry, ldtOut, "", True)
        If ldtOut.Rows.Count = 0 Then
            WriteLog("RTGS GL Account not found")
            Return False
        End If
        ' The incoming GL comes from RTGSInAcNo, falling back to RTGSOutAcno when that is NULL or
        ' 0; with neither set, nothing is posted.
        lUpdAcno = IIf(IsDBNull(ldtOut.Rows(0).Item("RTGSInAcNo")), 0, ldtOut.Rows(0).Item("RTGSInAcNo"))
        If lUpdAcno = 0 Then
            lUpdAcno = IIf(IsDBNull(ldtOut.Rows(0).Item("RTGSOutAcno")), 0, ldtOut.Rows(0).Item("RTGSOutAcno"))
        End If
        If lUpdAcno = 0 Then
            WriteLog("RTGS Incoming A/c Not Set in Currency")
            Return False
        End If

        ldtOut = Nothing
        Try

            If ldtLoanIn.Rows.Count > 0 Then
                ' A total of 0 skips the summary pair, but the rows are still posted one by one
                ' below.
                lAmount = ldtLoanIn.Compute("sum(Amount)", "")

                If lAmount <> 0 Then
                    If ldBusi Is Nothing Then
                        ldBusi = New CBSProc.bDailyTransactions
                    End If
                    lTDBatchNo = 0
                    ldBusi.TDBatchNumber = 0
                    ldBusi.ScrollID = 0
                    lScrollID = 0
                    With ldBusi
                        .TrnAuto = 0
                        .Amount = lAmount
                        .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                        ' FileBatchId is read from the first row only and names the whole file's
                        ' batch.
                        .Particulars = "RTGS : Batch " & ldtLoanIn.Rows(0).Item("FileBatchId")
                        .AcNo = lUpdAcno
                        .TrnType = 3
                        .BranchCode = lBranchCodePOFC
                        .TrnDate = dWorkingDate
                        .ChequeDate = dWorkingDate
                        If lTDBatchNo > 0 Then .TDBatchNumber = lTDBatchNo
                        If lScrollID > 0 Then .ScrollID = lScrollID
                        .VoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher
                        .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.POFC
                        AcBaseType = .gBaseType(.AcNo)
                        .VoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher
                        .EntryNode = 999
                        .EntryTime = Now
                        .AuthorisationNode = 999
                        .AuthorisationTime = Now
                        .Supervisor = 1
                        .OperatorID = 1
                        .Authorised = 1
                        .TrnDate = dWorkingDate
                        .ChequeDate = dWorkingDate
                        .ValueDate = dWorkingDate
                        .SystemGenerated = 1
                        .DispAcCurrency = .gAcCurrency(.AcNo)
                        .DenominationFlag = 1
                        .CurrencyCode = .DispAcCurrency
                        .CurrencyAmount = lAmount
                        .TrnProcessType = EnumClass.TransProcessEnum.ExceptionalTransfer
                        .Authorised = 1
                        .TransactionCode = .BranchCode
                        ' A failed leg leaves through Exit Try, which skips the row loop; the
                        ' function then ends without setting a result and returns False.
                        If InsertThruSP(ldBusi) = False Then
                            WriteLog(ldBusi.ErrorStr)
                            Exit Try
                        End If
                        ' The file's batch is the one the first leg of the pair is given.
                        rpTDBatchNo = .TDBatchNumber
                        ' The debit leg reuses ldBusi and changes only amount, side, particulars,
                        ' account and branch, so every other field carries over, including
                        ' whatever batch number the first leg left.
                        .Amount = lAmount
                        .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                        .Particulars = "RTGS : Batch " & ldtLoanIn.Rows(0).Item("FileBatchId")
                        .AcNo = lClearAcNo
                        .TrnType = 3
                        .BranchCode = lBranchCodePOFC
                        If InsertThruSP(ldBusi) = False Then
                            WriteLog(ldBusi.ErrorStr)
                            Exit Try
                        End If
                    End With
                End If
            End If

            ' ldBusi is one object reused for every row. TrnAuto, TDBatchNumber and ScrollID are
            ' reset each time so a row's vouchers do not carry the previous row's numbers; the
            ' other fields are overwritten below.
            For i As Integer = 0 To ldtLoanIn.Rows.Count - 1
                If ldBusi Is Nothing Then
                    ldBusi = New CBSProc.bDailyTransactions
                End If
                lTDBatchNo = 0
                ldBusi.TDBatchNumber = 0
                ldBusi.ScrollID = 0
                lScrollID = 0

                With ldBusi
                    .TrnAuto = 0
                    .Amount = ldtLoanIn.Rows(i).Item("Amount")
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .Particulars = "RTGS : " & ldtLoanIn.Rows(i).Item("SenderName") & " UTR " & ldtLoanIn.Rows(i).Item("TrnRefNo").ToString
                    .AcNo = ldtLoanIn.Rows(i).Item("UpdAcNo")
                    .TrnType = 3
                    .BranchCode = lBranchCodePOFC
                    .TrnDate = dWorkingDate
                    .ChequeDate = dWorkingDate
                    If lTDBatchNo > 0 Then .TDBatchNumber = lTDBatchNo
                    If lScrollID > 0 Then .ScrollID = lScrollID
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher
                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.POFC
                    ' The account's base type sets the voucher type (Loan for loan accounts,
                    ' transfer otherwise); that type and the bank nature then choose the branch
                    ' below.
                    AcBaseType = .gBaseType(.AcNo)
                    If AcBaseType = Enums.EnumClass.BaseTypeEnum.LoanAccounts Then
                        .VoucherType = EnumClass.VoucherTypesEnum.Loan
                    Else
                        .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher
                    End If
                    .EntryNode = 999
                    .EntryTime = Now
                    .AuthorisationNode = 999
                    .AuthorisationTime = Now
                    .Supervisor = 1
                    .OperatorID = 1
                    .Authorised = 1
                    .TrnDate = dWorkingDate
                    .ChequeDate = dWorkingDate
                    .ValueDate = dWorkingDate
                    .SystemGenerated = 1
                    .DispAcCurrency = .gAcCurrency(.AcNo)
                    .DenominationFlag = 1
                    .CurrencyCode = .DispAcCurrency
                    .CurrencyAmount = ldtLoanIn.Rows(i).Item("Amount")
                    .TrnProcessType = EnumClass.TransProcessEnum.CASA
                    ' A zero-amount row posts no voucher and falls straight through to Skip, so it
                    ' is marked posted with TDBatchNumber 0.
                    If .Amount <> 0 Then
                        ' Loan vouchers, and advance accounts when the bank nature is BRISAREL,
                        ' take the repayment-split path. That path also writes a bTrnSpl detail
                        ' row for the voucher.
                        If .VoucherType = EnumClass.VoucherTypesEnum.Loan OrElse (bytBankNature = EnumClass.BankNatureEnum.BRISAREL AndAlso AcBaseType = EnumClass.BaseTypeEnum.Advance) Then
                            WriteLog(i & " - Loan Voucher / BRISAREL Adv Voucher")
                            ' Loads the whole account so FillLoanInfoCommon can read its type
                            ' flags, loan details and master balances.
                            .Accounts.GetRecordAll(.AcNo, Nothing, 0, 0)
                            WriteLog(i & " - GetRecordALL done")
                            ' The account type's GenerateInt7RecPayVch and ODIntOnDeposit are
                            ' passed as the flag byte and the breakup option; the split lands in
                            ' the vs* fields used just below.
                            Call FillLoanInfoCommon(.Accounts.AccountType.GenerateInt7RecPayVch, .Accounts, .Amount, dWorkingDate, .Accounts.AccountType.ODIntOnDeposit)
                            WriteLog(i & " - FillLoanInfoCommon done")
                            ' Row vouchers go in with Authorised = 0, overriding the 1 set above.
                            .Authorised = 0
                            .TrnProcessType = EnumClass.TransProcessEnum.CASA
                            If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                                lLoanIntDetails = New CBSProc.bTrnSpl
                                With lLoanIntDetails
                                    ' The detail row is tied to the voucher through
                                    ' ldBusi.TrnAuto, read after the insert.
                                    .TrnNo = ldBusi.TrnAuto
                                    .BranchCode = ldBusi.BranchCode
                                    .TrnDate = ldBusi.TrnDate
                                    .CorrAcNo = ldBusi.AcNo
                                    .CorrAcName = ""
                                    ' Thirteen fields: four zeros, then NPA interest, charges,
                                    ' penal, interest and principal, then four zeros.
                                    .MOFParticulars = "0" & ROWDELIMINATOR & _
                                                   "0" & ROWDELIMINATOR & _
                                                   "0" & ROWDELIMINATOR & _
                                                   "0" & ROWDELIMINATOR & _
                                                   vsReceivableNPAInt & ROWDELIMINATOR & _
                                                   vsCharges3 & ROWDELIMINATOR & _
                                                   vsPenal3 & ROWDELIMINATOR & _
                                                   vsInterest3 & ROWDELIMINATOR & _
                                                   vsPrincipal3 & ROWDELIMINATOR & _
                                                   "0" & ROWDELIMINATOR & _
                                                   "0" & ROWDELIMINATOR & _
                                                   "0" & ROWDELIMINATOR & _
                                                   "0"
                                    .MOFCurrencyCode = ldBusi.CurrencyCode
                                    .MOFAmount = ldBusi.Amount
                                    .ScrollID = ldBusi.ScrollID
                                    ' The detail insert's result is not checked; the credit leg
                                    ' proceeds either way.
                                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End With
                                WriteLog(i & " - InsertUpdateRecord done")
                                ' The credit leg keeps the unauthorised CASA settings and batch
                                ' number from the debit leg. It switches to the pool account, and
                                ' its particulars name the UpdAcNo being credited.
                                .Amount = ldtLoanIn.Rows(i).Item("Amount")
                                .CrDr = EnumClass.TransactionNatureEnum.Credit
                                .Particulars = "RTGS : " & ldtLoanIn.Rows(i).Item("SenderName") & " Cr A/c No " & ldtLoanIn.Rows(i).Item("UpdAcNo") & " UTR " & ldtLoanIn.Rows(i).Item("TrnRefNo").ToString
                                .AcNo = lClearAcNo
                                .TrnType = 3
                                .VoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher
                                .BranchCode = lBranchCodePOFC
                                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                                    WriteLog(i & " - Insert thru SP done 2 ")
                                    ' Only when both legs succeed does control reach Skip, which
                                    ' marks the row posted.
                                    GoTo Skip
                                Else
                                    WriteLog(i & " - Insert thru SP error 2")
                                    WriteLog(ldBusi.ErrorStr)
                                    ' Leaves the row at VoucherPosted = 0 and moves to the next
                                    ' row.
                                    Continue For
                                End If
                            Else
                                WriteLog(i & " - InsertUpdate failed")
                                WriteLog(ldBusi.ErrorStr)
                                Continue For
                            End If
                        Else
                            ' Non-loan path: the same two legs without a loan split or detail row.
                            ' TransactionCode takes the branch code, as in the summary pair.
                            .Authorised = 0
                            .TrnProcessType = EnumClass.TransProcessEnum.CASA
                            .TransactionCode = .BranchCode
                            WriteLog(i & " - Not Loan/Adv trn")
                            If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                                WriteLog(i & " - Insert thru SP Done 1")
                                .Amount = ldtLoanIn.Rows(i).Item("Amount")
                                .CrDr = EnumClass.TransactionNatureEnum.Credit
                                .Particulars = "RTGS : " & ldtLoanIn.Rows(i).Item("SenderName") & " Cr A/c No " & ldtLoanIn.Rows(i).Item("UpdAcNo") & " UTR " & ldtLoanIn.Rows(i).Item("TrnRefNo").ToString
                                .AcNo = lClearAcNo
                                .TrnType = 3
                                .BranchCode = lBranchCodePOFC
                                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                                    WriteLog(i & " - Insert thru SP done 2 ")
                                    GoTo Skip
                                Else
                                    WriteLog(i & " - Insert thru SP error 2")
                                    WriteLog(ldBusi.ErrorStr)
                                    Continue For
                                End If
                            Else
                                WriteLog(i & " - Insert thru sp error 1")
                                WriteLog(ldBusi.ErrorStr)
                                Continue For
                            End If
                        End If
                    End If
Skip:
                    ' Stores the batch number ldBusi holds after the last insert and the working
                    ' date formatted by GetDateStringForSQL, matching the row by its Auto key.
                    lSqlQry = "UPDATE RTGSNEFTInTrn SET VoucherPosted = 1 , trndate = '" & oData.GetDateStringForSQL(.TrnDate, False) & "',TDBatchNumber=" & .TDBatchNumber & "  WHERE Auto = " & ldtLoanIn.Rows(i).Item("Auto")
                    oData.executeQueryNew(lSqlQry, False, 180)
                End With
            Next
            ' Reached after the loop whatever became of individual rows.
            Return True
        Catch ex As Exception
            ' Any exception, such as a NULL Amount that cannot be cast, ends the whole run with
            ' False; rows already marked posted stay posted.
            WriteLog("Err in sSaveDailyTrn : " & ex.Message)
            Return False
        Finally
            ldBusi = Nothing
            ldtLoanIn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the bank nature from the bank parameters. An exception is swallowed and the function
    ''' falls back to 0, the Int16 default.
    ''' </summary>
    Function GetBankNature() As Int16
        Dim vsData As New CBSData.dBankParameters
        Try
            Return vsData.GetBankNature
        Catch ex As Exception

        Finally
            vsData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Clears the split fields first, so a row whose split fails or is skipped carries zeros rather
    ''' than the previous row's figures. The breakup path runs only when the flag byte is 1 and
    ''' either the breakup option is 1 or the bank nature is DortezaCathlolic, BRISAREL or
    ''' SYSALINBANK. Otherwise the due-based split in FillLoanInfo runs. Errors are only logged.
    ''' </summary>
    Private Sub FillLoanInfoCommon(ByVal bytGenerateRecPayvch As Byte, ByRef pobjAccounts As CBSProc.bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByVal mLoanRepayWithBreakup As Int16 = 0)
        Try
            ClearViewStateForLoan()
            Dim lCount As Integer
            ' GetBankNature is queried afresh for each comparison, up to three times per call.
            If mLoanRepayWithBreakup = 1 OrElse GetBankNature() = EnumClass.BankNatureEnum.DortezaCathlolic OrElse GetBankNature() = EnumClass.BankNatureEnum.BRISAREL OrElse GetBankNature() = EnumClass.BankNatureEnum.SYSALINBANK Then
                lCount = 1
            Else
                lCount = 0
            End If
            If lCount = 1 And bytGenerateRecPayvch = 1 Then
                Call ShowExtraLoanDtl(pobjAccounts, pAmount, pWorkingDate)
                Exit Sub
            End If
            Call FillLoanInfo(pobjAccounts, pAmount)
        Catch ex As Exception
            WriteLog("Error FillLoanInfoCommon : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Splits pAmount over the loan's outstanding charges, penal, interest and principal, read from
    ''' its bLoanDetails record, and writes the four heads to the vs* fields; vsReceivableNPAInt is
    ''' not touched. If the loan record cannot be read, the sub returns with the fields as the
    ''' caller left them.
    ''' </summary>
    Private Sub FillLoanInfo(ByRef pobjAccounts As CBSProc.bAccounts, ByVal pAmount As Decimal)
        Dim vlAcno As Double
        Dim vBal As Decimal
        Dim ldblInstallmentAmount, ldblTotolDue, mNormalail, mODDue As Decimal
        Dim strIntPatt As String
        strIntPatt = String.Empty

        Dim mOverDueIntDue As Decimal
        Dim mODIntAccured As Decimal
        Dim mPenINTAccured, mPrinDueBRec As Decimal
        Dim mDueCharges, mDuePenal, mDueInt, mDuePrin As Decimal
        Dim mRecCharges, mRecPenal, mRecInt, mRecPrin As Decimal
        Dim mBalCharges, mBalPenal, mBalInt, mBalPrin As Decimal
        Dim mDueInstalment As Integer

        Try
            vlAcno = pobjAccounts.AcNo
            vBal = pAmount
            strIntPatt = pobjAccounts.LoanDetails.LoanRepPattern
            If strIntPatt = "" Then
                strIntPatt = pobjAccounts.AccountType.LoanRepPattern
            End If
            If strIntPatt = "" Then
                strIntPatt = "2341"
            End If
            Dim objLoanDtl As New CBSProc.bLoanDetails()
            If objLoanDtl.GetRecord(vlAcno) = False Then
                objLoanDtl = Nothing
                Exit Sub
            End If
            With objLoanDtl
                ldblInstallmentAmount = .InstalmentAmount
                ldblTotolDue = .DueSilentCharges
                mNormalail = .DueSilentPenal
                mODDue = .DueSilentInterest
                mDueInstalment = .DueInstalment - .PaidInstalment
                mDueCharges = .DueCharges
                mRecCharges = .RecCharges
                ' Each outstanding head is due minus received, floored at 0 so an overpaid head
                ' takes nothing. Principal is not floored here because both branches below replace
                ' it.
                mBalCharges = .DueCharges - .RecCharges
                If mBalCharges < 0 Then
                    mBalCharges = 0
                End If
                mDuePenal = .DuePenal
                mRecPenal = .RecPenal
                mBalPenal = .DuePenal - .RecPenal
                If mBalPenal < 0 Then
                    mBalPenal = 0
                End If
                mDueInt = .DueInterest
                mRecInt = .RecInterest
                mBalInt = .DueInterest - .RecInterest
                If mBalInt < 0 Then
                    mBalInt = 0
                End If
                mDuePrin = .DuePrinciple
                mRecPrin = .RecPrinciple
                mBalPrin = .DuePrinciple - .RecPrinciple
                ' For accounts with simple or compound debit interest, outside Gramin banks, the
                ' whole amount goes to principal and the other heads are zeroed; e.g. 1000 gives
                ' principal 1000.
                If (pobjAccounts.AccountMaster.InterestIndDr = EnumClass.InterestComputationEnum.Simple Or pobjAccounts.AccountMaster.InterestIndDr = EnumClass.InterestComputationEnum.Compound) AndAlso GetBankNature() <> EnumClass.BankNatureEnum.GraminBank Then
                    mBalCharges = 0
                    mBalInt = 0
                    mBalPenal = 0
                    mBalPrin = vBal
                Else
                    ' Otherwise charges, penal and interest take their outstanding, and principal
                    ' takes what is left. For example, 1000 with charges 100, penal 50 and
                    ' interest 300 outstanding gives principal 550. A head is trimmed when it
                    ' exceeds what the heads before it leave of the amount.
                    If mBalCharges > vBal Then mBalCharges = vBal
                    mOverDueIntDue = mDueCharges - mRecCharges - mBalCharges
                    If mBalPenal > vBal - mBalCharges Then
                        mBalPenal = vBal - mBalCharges
                        If mBalPenal < 0 Then
                            mBalPenal = 0
                        End If
                    End If
                    mODIntAccured = mDuePenal - mRecPenal - mBalPenal
                    If mBalInt > vBal - (mBalCharges + mBalPenal) Then
                        mBalInt = vBal - (mBalCharges + mBalPenal)
                        If mBalInt < 0 Then
                            mBalInt = 0
                        End If
                    End If
                    mPenINTAccured = mDueInt - mRecInt - mBalInt
                    ' Principal is the remainder, so the four heads always add up to the amount.
                    ' E.g. 200 against charges 100, penal 50 and interest 300 gives charges 100,
                    ' penal 50, interest trimmed to 50, and principal 0.
                    mBalPrin = vBal - (mBalCharges + mBalPenal + mBalInt)
                    mPrinDueBRec = mDuePrin - mRecPrin - mBalPrin
                End If
            End With
            vsCharges3 = mBalCharges
            vsPenal3 = mBalPenal
            vsInterest3 = mBalInt
            vsPrincipal3 = mBalPrin
            objLoanDtl = Nothing
        Catch ex As Exception
            WriteLog("Error FillLoanInfo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the ordered BRISAREL split on pAmount and copies four of its results into the split
    ''' fields: current extra interest as penal, current interest as interest, NPA interest, and
    ''' principal. The split also recovers reversed interest, other and insurance charges, the
    ''' appraisal charge, and earlier penal and interest, but none of these is copied, and
    ''' vsCharges3 keeps its zero.
    ''' </summary>
    Private Sub ShowExtraLoanDtl(ByRef pObjAccount As CBSProc.bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date)
        Dim vdblInstIntCur, vdblInstPenalty As Decimal
        Dim vdblRecInsurance, vdblRecOth, vdblNPAInt, vdblRecRevInt As Decimal
        Dim vdblRecExtraInt, vdblRecRegInt As Decimal
        Dim vdblRecExtraCurInt, vdblRecCurInt As Decimal
        Dim vdblRecPrinicpal As Decimal
        Try
            vdblRecRevInt = pAmount
            If pObjAccount.BaseType = EnumClass.BaseTypeEnum.LoanAccounts Then
                ' Replaced at the end of this sub by the principal the split returns.
                vsPrincipal3 = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf pObjAccount.BaseType = EnumClass.BaseTypeEnum.Advance Then
            End If
            Me.FillLoanRepaymentForBRISAREL(pObjAccount.AcNo, vdblRecRevInt, pObjAccount, vdblInstIntCur, vdblInstPenalty, vdblRecInsurance, vdblRecOth, vdblRecExtraInt, vdblRecRegInt, vdblRecExtraCurInt, vdblRecCurInt, vdblNPAInt, vdblRecPrinicpal, "", pWorkingDate)
            vsPenal3 = vdblRecExtraCurInt
            vsInterest3 = vdblRecCurInt
            vsReceivableNPAInt = vdblNPAInt
            vsPrincipal3 = vdblRecPrinicpal
        Catch ex As Exception
            WriteLog("Error ShowExtraLoanDtl : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Walks the voucher amount down a fixed order of heads, each taking the lesser of its
    ''' outstanding figure and what remains: reversed interest, other charges, insurance, appraisal
    ''' charge, penal, interest, then current extra and current interest applied up to the working
    ''' date, then NPA interest. What is left is principal. Each recovered figure goes out through
    ''' its ByRef parameter, and an error is logged with the outputs left as far as the walk got.
    ''' </summary>
    Private Function FillLoanRepaymentForBRISAREL(ByVal dblAcno As Double, ByVal decVoucherAmount As Decimal, _
                                 ByVal pObjAccount As CBSProc.bAccounts, _
                                 ByRef decDueExtraCurrInt As Decimal, _
                                 ByRef decDueCurrInt As Decimal, _
                                 ByRef decRecInsuChg As Decimal, _
                                 ByRef decRecOthChg As Decimal, _
                                 ByRef decRecExtraInt As Decimal, _
                                 ByRef decRecInt As Decimal, _
                                 ByRef decRecExtraCurInt As Decimal, _
                                 ByRef decRecCurInt As Decimal, _
                                 ByRef decRecNPAInt As Decimal, _
                                 ByRef decRecPrincipal As Decimal, _
                                 ByRef strError As String, _
                               ByRef pWorkingDate As Date, _
                        Optional ByRef decRecRevInt As Decimal = 0, _
                        Optional ByRef decRecAprisalchg As Decimal = 0, _
                     Optional ByRef decReceivedLoanRebat As Decimal = 0) As Boolean


        Dim decNotReceivedInt, decNotReceivedPnlInt, decNotRecOthChg, decNotRecInsuChg, decNotReceivedRevInt, _
        decVoucharDetailAmount, decRecApprisalchg As Decimal
        Dim vsVoucherAmount As Decimal
        Dim lRevInt As Decimal
        Dim decDueExtraCurrInt2 As Decimal
        Dim decDueCurrInt2 As Decimal
        vsVoucherAmount = 0
        Try
            decNotRecInsuChg = pObjAccount.AccountMaster.InsuranceChg
            lRevInt = pObjAccount.AccountMaster.NPAInterest
            decNotRecOthChg = pObjAccount.AccountMaster.UnrecoverCharg

            decNotReceivedPnlInt = pObjAccount.AccountMaster.PenalInterestInd7
            decNotReceivedInt = pObjAccount.AccountMaster.InterestInd7
            decNotReceivedRevInt = pObjAccount.AccountMaster.RevInterestInd7


            ' The appraisal charge applies only for DortezaCathlolic. Appending "" makes Nothing
            ' read as 0.
            If GetBankNature() = EnumClass.BankNatureEnum.DortezaCathlolic Then
                decRecApprisalchg = Val(pObjAccount.AccountMaster.BCIssueCharges & "")
            End If
            If pObjAccount.BaseType = EnumClass.BaseTypeEnum.LoanAccounts Then
                vsVoucherAmount = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf pObjAccount.BaseType = EnumClass.BaseTypeEnum.Advance Then
                vsVoucherAmount = pObjAccount.AccountMaster.ClearBalance
            End If
            ' E.g. 1000 against reversed interest 100, other charges 50, no insurance or
            ' appraisal, penal 200, interest 300, no applied interest and NPA interest 100 leaves
            ' principal 250. With only 300, penal is cut to 150 and every later head, principal
            ' included, gets 0.
            decVoucharDetailAmount = decVoucherAmount
            If decNotReceivedRevInt > decVoucharDetailAmount Then
                decNotReceivedRevInt = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= decNotReceivedRevInt
            End If
            decRecRevInt = decNotReceivedRevInt
            If decNotRecOthChg > decVoucharDetailAmount Then
                decNotRecOthChg = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= decNotRecOthChg
            End If
            decRecOthChg = decNotRecOthChg
            If decNotRecInsuChg > decVoucharDetailAmount Then
                decNotRecInsuChg = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= decNotRecInsuChg
            End If
            decRecInsuChg = decNotRecInsuChg
            If decRecApprisalchg > decVoucharDetailAmount Then
                decRecApprisalchg = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= decRecApprisalchg
            End If
            decRecAprisalchg = decRecApprisalchg
            If decNotReceivedPnlInt > decVoucharDetailAmount Then
                decNotReceivedPnlInt = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= decNotReceivedPnlInt
            End If
            decRecExtraInt = decNotReceivedPnlInt

            If decNotReceivedInt > decVoucharDetailAmount Then
                decNotReceivedInt = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= decNotReceivedInt
            End If
            decRecInt = decNotReceivedInt
            ' Interest up to the working date is applied only when the type has ApplyIntAtTran = 1
            ' and something remains after the earlier heads. Loan types further need IntOnEMIBasis
            ' 0, or 1 with equal instalments. The two locals passed in feed the next steps and
            ' stay 0 when no interest is applied.
            If pObjAccount.AccountType.BaseType = EnumClass.BaseTypeEnum.LoanAccounts Then
                If (pObjAccount.AccountType.ApplyIntAtTran = 1 And decVoucharDetailAmount > 0 And (pObjAccount.AccountType.IntOnEMIBasis = 0 Or (pObjAccount.AccountType.IntOnEMIBasis = 1 And pObjAccount.LoanDetails.InstallmentType = Enums.EnumClass.InstallmentTypeEnum.EqualInstallment))) Then
                    pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decDueCurrInt2, decDueExtraCurrInt2, 0, 0, False, 0, 0, 0, False, False)
                    decDueExtraCurrInt = decDueExtraCurrInt2
                    decDueCurrInt = decDueCurrInt2
                End If
            ElseIf (pObjAccount.AccountType.ApplyIntAtTran = 1 And decVoucharDetailAmount > 0) Then
                pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decDueCurrInt2, decDueExtraCurrInt2, 0, 0, False, 0, 0, 0, False, False)
                decDueExtraCurrInt = decDueExtraCurrInt2
                decDueCurrInt = decDueCurrInt2
            End If
            ' These outputs are set on every path and hold the untrimmed figures, 0 when no
            ' interest was applied; decRecExtraCurInt and decRecCurInt below hold the trimmed
            ' ones.
            decDueExtraCurrInt = decDueExtraCurrInt2
            decDueCurrInt = decDueCurrInt2
            If decDueExtraCurrInt2 > decVoucharDetailAmount Then
                decDueExtraCurrInt2 = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= decDueExtraCurrInt2
            End If
            decRecExtraCurInt = decDueExtraCurrInt2

            If decDueCurrInt2 > decVoucharDetailAmount Then
                decDueCurrInt2 = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= decDueCurrInt2
            End If
            decRecCurInt = decDueCurrInt2

            ' NPA interest comes last before principal, so it is recovered only from what the
            ' interest heads leave.
            If lRevInt > decVoucharDetailAmount Then
                lRevInt = decVoucharDetailAmount
                decVoucharDetailAmount = 0
            Else
                decVoucharDetailAmount -= lRevInt
            End If
            decRecNPAInt = lRevInt
            ' Principal never goes negative as long as the amount and every head are non-negative.
            decRecPrincipal = decVoucharDetailAmount
        Catch ex As Exception
            WriteLog("Error FillLoanRepaymentForBRISAREL : " & ex.Message)
            WriteLog(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets all five split fields to zero; FillLoanInfoCommon is its only caller.
    ''' </summary>
    Private Sub ClearViewStateForLoan()
        vsCharges3 = 0
        vsPenal3 = 0
        vsInterest3 = 0
        vsPrincipal3 = 0
        vsReceivableNPAInt = 0
    End Sub
End Class
