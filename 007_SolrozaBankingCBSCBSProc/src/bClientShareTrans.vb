' Holds one share transaction record as properties, moves it to and from a single-row DataTable,
' and posts share purchase and sale vouchers as daily transactions. GetRecord loads rsMain through
' dClientShareTrans and copies row 0 into the properties. InsertUpdateRecord copies the properties
' back with FillRs, saves through the data layer, then re-reads row 0. rsMain is the state these
' methods share, so the fill routines need a table that already has a row. The two voucher methods
' read exchange settings and then run the same legs through bDailyTransactions twice: a first pass
' that only validates, and a second that inserts unless blnPosting is False.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData.DataCommon
Public Class bClientShareTrans
    Inherits BusinessCommon
    ''' <summary>
    ''' Every catch block in the class passes this name, with its own method label, to LANVOVEXError
    ''' and rethrows the result.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClientShareTrans"

    Private mvarAuto As Integer
    ''' <summary>
    ''' Date-like values are typed Object so they can hold DBNull.Value when the column is null;
    ''' FillProperties stores that and FillRs writes it back unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarTerminalType As Short
    Private mvarCRDR As Short
    Private mvarSDPID As String
    Private mvarSClientId As Double
    Private mvarOffMarket As Short
    Private mvarSettlementDate As Object
    Private mvarSettlementNo As String
    Private mvarBDPId As String
    Private mvarBClientID As Double
    Private mvarBatchId As Integer
    Private mvarStatus As Short
    Private mvarEntryOpr As Short
    Private mvarEntrySpr As Short
    Private mvarAuthorised As Short
    Private mvarEntryNode As Short
    Private mvarEntryDate As Object
    Private mvarParticulars As String
    Private mvarTDBatchId As Long
    Private mvarDailyTrnDate As Object
    Private mvarDailyTrnAuto As Long  'local copy

    ''' <summary>
    ''' Set only on the validation-failure returns of the voucher methods; the other False returns
    ''' leave whatever text was already here.
    ''' </summary>
    Public sError As String
    ''' <summary>
    ''' Row buffer shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; both fill
    ''' routines work only on row 0, so an empty or missing table makes them throw.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Carries the Auto column; FillRs saves 0 as DBNull, so 0 means no value on save and reads
    ''' back as 0.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property TerminalType() As Short
        Get
            TerminalType = mvarTerminalType
        End Get
        Set(ByVal Value As Short)
            mvarTerminalType = Value
        End Set
    End Property

    Public Property CRDR() As Short
        Get
            CRDR = mvarCRDR
        End Get
        Set(ByVal Value As Short)
            mvarCRDR = Value
        End Set
    End Property

    Public Property SDPID() As String
        Get
            SDPID = mvarSDPID
        End Get
        Set(ByVal Value As String)
            mvarSDPID = Value
        End Set
    End Property

    Public Property SClientId() As Double
        Get
            SClientId = mvarSClientId
        End Get
        Set(ByVal Value As Double)
            mvarSClientId = Value
        End Set
    End Property

    Public Property OffMarket() As Short
        Get
            OffMarket = mvarOffMarket
        End Get
        Set(ByVal Value As Short)
            mvarOffMarket = Value
        End Set
    End Property

    Public Property SettlementDate() As Object
        Get
            SettlementDate = mvarSettlementDate
        End Get
        Set(ByVal Value As Object)
            mvarSettlementDate = Value
        End Set
    End Property

    Public Property SettlementNo() As String
        Get
            SettlementNo = mvarSettlementNo
        End Get
        Set(ByVal Value As String)
            mvarSettlementNo = Value
        End Set
    End Property

    Public Property BDPId() As String
        Get
            BDPId = mvarBDPId
        End Get
        Set(ByVal Value As String)
            mvarBDPId = Value
        End Set
    End Property

    Public Property BClientID() As Double
        Get
            BClientID = mvarBClientID
        End Get
        Set(ByVal Value As Double)
            mvarBClientID = Value
        End Set
    End Property

    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal Value As Integer)
            mvarBatchId = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Short)
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal Value As Short)
            mvarEntrySpr = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property


    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property DailyTrnDate() As Object
        Get
            DailyTrnDate = mvarDailyTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarDailyTrnDate = Value
        End Set
    End Property

    Public Property DailyTrnAuto() As Long
        Get
            DailyTrnAuto = mvarDailyTrnAuto
        End Get
        Set(ByVal Value As Long)
            mvarDailyTrnAuto = Value
        End Set
    End Property

    Public Property TDBatchID() As Long
        Get
            TDBatchID = mvarTDBatchId
        End Get
        Set(ByVal Value As Long)
            mvarTDBatchId = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Null numeric columns become 0, null strings
    ''' become "", and null date columns stay DBNull.Value. With no row 0 the indexer throws, and
    ''' the error is rethrown through LANVOVEXError, so callers check Rows.Count first as GetRecord
    ''' does.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches, which is harmless here because reading a DBNull
                ' cell does not throw; with Option Strict Off the value is converted to the
                ' property type on assignment.
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), DBNull.Value, .Rows(0)("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                TerminalType = IIf(IsDBNull(.Rows(0)("TerminalType")), 0, .Rows(0)("TerminalType"))
                CRDR = IIf(IsDBNull(.Rows(0)("CRDR")), 0, .Rows(0)("CRDR"))
                SDPID = IIf(IsDBNull(.Rows(0)("SDPID")), "", .Rows(0)("SDPID"))
                SClientId = IIf(IsDBNull(.Rows(0)("SClientId")), 0, .Rows(0)("SClientId"))
                OffMarket = IIf(IsDBNull(.Rows(0)("OffMarket")), 0, .Rows(0)("OffMarket"))
                SettlementDate = IIf(IsDBNull(.Rows(0)("SettlementDate")), DBNull.Value, .Rows(0)("SettlementDate"))
                SettlementNo = IIf(IsDBNull(.Rows(0)("SettlementNo")), "", .Rows(0)("SettlementNo"))
                BDPId = IIf(IsDBNull(.Rows(0)("BDPId")), "", .Rows(0)("BDPId"))
                BClientID = IIf(IsDBNull(.Rows(0)("BClientID")), 0, .Rows(0)("BClientID"))
                BatchId = IIf(IsDBNull(.Rows(0)("BatchId")), 0, .Rows(0)("BatchId"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                EntryOpr = IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr"))
                EntrySpr = IIf(IsDBNull(.Rows(0)("EntrySpr")), 0, .Rows(0)("EntrySpr"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), DBNull.Value, .Rows(0)("EntryDate"))
                Particulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
                DailyTrnDate = IIf(IsDBNull(.Rows(0)("DailyTrnDate")), DBNull.Value, .Rows(0)("DailyTrnDate"))
                DailyTrnAuto = IIf(IsDBNull(.Rows(0)("DailyTrnAuto")), 0, .Rows(0)("DailyTrnAuto"))
                TDBatchID = IIf(IsDBNull(.Rows(0)("TDBatchID")), 0, .Rows(0)("TDBatchID"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, the reverse of FillProperties. Zero numbers and
    ''' empty strings are stored as DBNull, so a round trip of BranchCode 0 gives null in the row
    ''' and 0 again after FillProperties.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
                ' TrnDate is written as it is, so a DBNull loaded by FillProperties goes back as
                ' null.
                .Rows(0)("TrnDate") = TrnDate
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("TerminalType") = IIf(TerminalType = 0, DBNull.Value, TerminalType)
                .Rows(0)("CRDR") = IIf(CRDR = 0, DBNull.Value, CRDR)
                .Rows(0)("SDPID") = IIf(SDPID = "", DBNull.Value, SDPID)
                .Rows(0)("SClientId") = IIf(SClientId = 0, DBNull.Value, SClientId)
                .Rows(0)("OffMarket") = IIf(OffMarket = 0, DBNull.Value, OffMarket)
                ' Written only when IsDate holds; DBNull or any non-date leaves the row's current
                ' cell untouched instead of clearing it.
                If IsDate(SettlementDate) Then .Rows(0)("SettlementDate") = SettlementDate
                .Rows(0)("SettlementNo") = IIf(SettlementNo = "", DBNull.Value, SettlementNo)
                .Rows(0)("BDPId") = IIf(BDPId = "", DBNull.Value, BDPId)
                .Rows(0)("BClientID") = IIf(BClientID = 0, DBNull.Value, BClientID)
                .Rows(0)("BatchId") = IIf(BatchId = 0, DBNull.Value, BatchId)
                ' Status is written even when 0, unlike the neighbouring numeric columns.
                .Rows(0)("Status") = Status
                .Rows(0)("EntryOpr") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)
                .Rows(0)("EntrySpr") = IIf(EntrySpr = 0, DBNull.Value, EntrySpr)
                .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                ' EntryDate is written as it is, the same as TrnDate.
                .Rows(0)("EntryDate") = EntryDate
                .Rows(0)("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                ' Same rule as SettlementDate: a non-date keeps the cell's current value.
                If IsDate(DailyTrnDate) Then .Rows(0)("DailyTrnDate") = DailyTrnDate
                .Rows(0)("DailyTrnAuto") = IIf(DailyTrnAuto = 0, DBNull.Value, DailyTrnAuto)
                .Rows(0)("TDBatchID") = IIf(TDBatchID = 0, DBNull.Value, TDBatchID)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for the given Auto and transaction date into rsMain through
    ''' dClientShareTrans. It returns True and fills the properties from the first row only when
    ''' rows came back. On Nothing or an empty table it returns False and leaves the properties
    ''' unchanged, but rsMain still holds the new result.
    ''' </summary>
    Public Function GetRecord(ByVal [Auto] As Integer, ByVal mTrnDate As Object, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim ClientshareDB As New dClientShareTrans
            ClientshareDB = New dClientShareTrans
            rsMain = ClientshareDB.GetRecord([Auto], mTrnDate, "")
            GetRecord = False
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            ClientshareDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. For Insert, rsMain is reloaded and a new row appended. For any
    ''' other mode it reuses the row left by an earlier successful GetRecord, without which FillRs
    ''' fails on rsMain. UpdateMode is ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim blnUpCl As Boolean
        Dim DbClass As New dClientShareTrans
        Try
            DbClass = New dClientShareTrans
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' GetRecord replaces rsMain with the data layer's result for Auto 0 and the
                ' current TrnDate. If that table has a row, FillProperties also overwrites the
                ' properties from it before FillRs runs.
                GetRecord(0, mvarTrnDate)
                Dim rwself As DataRow
                ' NewRow takes the table's columns, so the row has every column FillRs writes.
                ' FillRs fills row 0, which is this new row only when the reloaded table had no
                ' rows.
                rwself = rsMain.NewRow
                rsMain.Rows.Add(rwself)
            End If
            FillRs()
            ' The data layer saves the whole table, and its Boolean becomes the result.
            blnUpCl = DbClass.InsertUpdateRecord(rsMain)
            ' Re-reading row 0 after the save brings any values the data layer wrote into the row
            ' back into the properties.
            FillProperties()
            DbClass = Nothing
            InsertUpdateRecord = blnUpCl
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the opening balance change straight to dClientShareTrans and returns True. Any
    ''' failure surfaces as the wrapped exception rather than as False.
    ''' </summary>
    Public Function UpdateOpeningBalance(ByVal mDpId As String, ByVal mClientId As Double, ByVal mTrnDate As Object, ByVal ScriptCode As String, ByVal mQty As Integer) As Boolean
        Dim DbClass As New dClientShareTrans
        Try
            Call DbClass.UpdateOpeningBalance(mDpId, mClientId, mTrnDate, ScriptCode, mQty)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchNo", gModuleName)
        Finally
            DbClass = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a share purchase as daily-transaction legs in one batch. The party account is debited
    ''' with the purchase value plus brokerage, the ExchangeParkingGLAcno account is credited with
    ''' the value, and the ExchangeBrokeragePLAcno account is credited with the brokerage when that
    ''' is above zero. intTDBatchNo and intScrollId go in as the batch to use and come back with
    ''' what the object holds after the party leg is inserted. intAuto returns that leg's TrnAuto.
    ''' </summary>
    Public Function PurchaseVoucherProcess(ByVal blnPosting As Boolean, ByVal pExchange As Integer, ByVal pRate As Double, ByVal pScript As String, ByVal pQty As Double, ByVal pPartyAcno As Double, ByVal pBranchCode As Integer, ByRef intTDBatchNo As Long, ByRef intScrollId As Long, ByRef intAuto As Long) As Boolean
        Dim intSharePurchase As Decimal
        Dim intParkingGLAcno As Double
        Dim intBrokeragePLAcno As Double
        Dim intBrokerageAmount As Decimal
        Dim blnFirst As Boolean
        Dim blnProcessOK As Boolean
        Dim DbDataLayer As Solroza.Banking.CBS.CBSData.DataCommon
        Dim rs As DataTable
        Dim objAcc As bAccounts
        Dim objDailyTrn As bDailyTransactions
        Dim strServiceTaxVoucherInfo As String = ""
        blnProcessOK = False
        DbDataLayer = New Solroza.Banking.CBS.CBSData.DataCommon
        Try
            ' When the script exists in ShareScriptMaster, its StockExchg replaces the pExchange
            ' argument; otherwise the caller's value is used. Quotes in pScript are doubled for
            ' the SQL literal.
            rs = DbDataLayer.OpenDataTable("Select * From ShareScriptMaster where scriptcode = '" & Replace(pScript, "'", "''") & "'", rs, "", True)
            If rs.Rows.Count > 0 Then
                pExchange = GetIntegerValue(rs.Rows(0)("StockExchg"))
            End If
            rs = Nothing
            rs = New DataTable
            ' Missing exchange settings stop the process before any leg is built.
            rs = DbDataLayer.OpenDataTable("select * from ExchangeDetails where ExchangeCode=" & pExchange, rs, "", True)
            If rs.Rows.Count = 0 Then
                sError = "Exchange Details - This Facility Is Temporary Not Available."
                Return False
            Else
                ' Val turns a blank or non-numeric account number into 0, which the checks below
                ' treat as not configured.
                intParkingGLAcno = Val(rs.Rows(0).Item("ExchangeParkingGLAcno").ToString())
                intBrokeragePLAcno = Val(rs.Rows(0).Item("ExchangeBrokeragePLAcno").ToString())
                intBrokerageAmount = Math.Round((intSharePurchase * Val(rs.Rows(0).Item("BuyBrokerageRate").ToString())) / 100, 2)
            End If
            ' Without a parking account neither pass can run.
            If intParkingGLAcno <= 0 Then
                sError = "Exchange Account - This Facility Is Temporary Not Available."
                Return False
            End If

            ' Quantity times rate, rounded to 2 decimals; for example 10 × 123.456 gives 1234.56.
            intSharePurchase = Math.Round(pQty * pRate, 2)

            ' No brokerage account means no brokerage. The amount is zeroed, which drops the extra
            ' party debit and skips the third leg.
            If intBrokeragePLAcno = 0 Then
                intBrokerageAmount = 0
            End If


            ' Runs at most twice. In pass one blnFirst is False: each leg is built and only
            ' IsValid is checked, and at the end blnFirst becomes True. In pass two the loop
            ' returns True at once when blnPosting is False (validate only), or inserts every leg
            ' and exits. A failed check in pass one returns False before anything is inserted.
            Do
                'Insert Daily Trn Entry for Purchase amount DEBIT to Party Account 
                If blnFirst = True And blnPosting = False Then
                    Return True
                End If

                ' A fresh transaction and account object is made on each pass; the same
                ' objDailyTrn is then reused for the later legs.
                objDailyTrn = New bDailyTransactions
                objAcc = New bAccounts
                'GL Head wise transaction enable
                If objAcc.GetRecord(pPartyAcno, Nothing, 0, 0, True, True) = False Then
                    ' An account that fails to load ends the method with False and no sError text.
                    Return False
                End If

                With objDailyTrn
                    .AcNo = pPartyAcno
                    .CurrencyCode = objAcc.CurrencyCode
                    .BranchCode = pBranchCode
                    ' Legs are dated with gWorkingDateOfHO, not the record's TrnDate. They carry
                    ' fixed operator, supervisor and node IDs of 1, with the current time as
                    ' authorisation time.
                    .TrnDate = gWorkingDateOfHO
                    ' The party debit covers value plus brokerage; with 1234.56 and brokerage
                    ' 12.35 it is 1246.91, matching the 1234.56 parking credit plus the 12.35
                    ' brokerage credit.
                    .Amount = intSharePurchase + intBrokerageAmount
                    .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                    .TrnType = Enums.EnumClass.TransactionTypeEnum.CLEARING
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher
                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Investment
                    .OperatorID = 1
                    .EntryNode = 1
                    .Supervisor = 1
                    .AuthorisationNode = 1
                    .AuthorisationTime = Date.Now
                    .Particulars = "Share script purchase : " & pScript & " Qty " & pQty & " Rate " & pRate.ToString("0.00")
                    .ServiceTaxVoucherInfo = strServiceTaxVoucherInfo
                    .TrnProcessType = EnumClass.TransProcessEnum.BatchProcessing
                    ' In pass one these are the caller's values. In pass two the insert may change
                    ' them, and they are copied back so every later leg uses the same batch and
                    ' scroll.
                    .TDBatchNumber = intTDBatchNo
                    .ScrollID = intScrollId
                    .ChequeDate = gWorkingDateOfHO
                    ' Only pass two inserts. The batch and scroll numbers left on the object by
                    ' the party insert go into the ByRef arguments for the remaining legs and for
                    ' the caller.
                    If blnFirst = True Then
                        Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                        intTDBatchNo = .TDBatchNumber
                        intScrollId = .ScrollID

                    Else
                        ' Pass one validates without saving; the object's ErrorStr is prefixed
                        ' into sError.
                        If Not .IsValid Then
                            sError = "Trading Account msg " & .ErrorStr
                            Return False
                        End If
                    End If
                    ' Taken from the party leg before the later legs reset TrnAuto to 0.
                    intAuto = .TrnAuto
                End With


                'Insert Daily Trn Entry for Purchase amount CREDIT to Exchange Parking Account 
                If objAcc.GetRecord(intParkingGLAcno, Nothing, 0, 0, True, True) = False Then
                    Return False
                End If
                ' objAcc has just been reloaded for the parking account, so CurrencyCode now comes
                ' from that account.
                With objDailyTrn
                    ' Resetting TrnAuto makes the leg a new row on insert. Fields not set here,
                    ' such as TrnDate, BranchCode, TrnType and the operator IDs, carry over from
                    ' the party leg.
                    .TrnAuto = 0
                    .AcNo = intParkingGLAcno
                    .CurrencyCode = objAcc.CurrencyCode
                    .Amount = intSharePurchase
                    .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher
                    .Particulars = "Trading Account : " & pPartyAcno & ",Share script purchase : " & pScript & " Qty " & pQty & " Rate " & pRate.ToString("0.00")
                    .ServiceTaxVoucherInfo = ""
                    .TDBatchNumber = intTDBatchNo
                    .ScrollID = intScrollId
                    If blnFirst = True Then
                        Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    Else
                        If Not .IsValid Then
                            sError = "Exchange Account - " & .ErrorStr
                            Return False
                        End If
                    End If

                    ' With no brokerage, the parking leg ends the pass: pass two exits with
                    ' success, and pass one moves on to pass two.
                    If intBrokerageAmount <= 0 Then
                        If blnFirst = True Then
                            blnProcessOK = True
                            Exit Do
                        Else
                            blnFirst = True
                        End If
                    Else
                        ' The brokerage leg reuses the object again. objAcc is not reloaded, so
                        ' CurrencyCode stays that of the parking account.
                        .TrnAuto = 0
                        .AcNo = intBrokeragePLAcno
                        .Amount = intBrokerageAmount
                        .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                        .VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher
                        .Particulars = "Buy Brokerage " & pPartyAcno & ",Share script purchase : " & pScript & " Qty " & pQty & " Rate " & pRate.ToString("0.00")
                        .ServiceTaxVoucherInfo = ""
                        .TDBatchNumber = intTDBatchNo
                        .ScrollID = intScrollId
                        If blnFirst = True Then
                            Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                            blnProcessOK = True
                            Exit Do
                        Else
                            If Not .IsValid Then
                                sError = "Brockerage Account - " & .ErrorStr
                                Return False
                            End If
                            ' Reaching here in pass one means all three legs validated.
                            blnFirst = True
                        End If
                    End If
                End With
            Loop
            ' Reached only through Exit Do after pass two's inserts, where blnProcessOK has just
            ' been set to True.
            PurchaseVoucherProcess = blnProcessOK
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PurchaseVoucherProcess", gModuleName)
        Finally
            ' Runs on every exit path, including the early Returns inside the loop.
            objDailyTrn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Mirrors PurchaseVoucherProcess with the same exchange lookup, two-pass loop and ByRef batch
    ''' handling. Here the party account is credited with value plus brokerage, the
    ''' ExchangeParkingGLAcno account is debited with the value, and the ExchangeBrokeragePLAcno
    ''' account is credited with the brokerage.
    ''' </summary>
    Public Function SaleVoucherProcess(ByVal blnPosting As Boolean, ByVal pExchange As Integer, ByVal pRate As Double, ByVal pScript As String, ByVal pQty As Double, ByVal pPartyAcno As Double, ByVal pBranchCode As Integer, ByRef intTDBatchNo As Long, ByRef intScrollId As Long, ByRef intAuto As Long) As Boolean
        Dim intSharePurchase As Decimal
        Dim intParkingGLAcno As Double
        Dim intBrokeragePLAcno As Double
        Dim intBrokerageAmount As Decimal
        Dim blnFirst As Boolean
        Dim blnProcessOK As Boolean
        Dim DbDataLayer As Solroza.Banking.CBS.CBSData.DataCommon
        Dim rs As DataTable
        Dim objAcc As bAccounts
        Dim objDailyTrn As bDailyTransactions
        Dim strServiceTaxVoucherInfo As String = ""
        blnProcessOK = False
        DbDataLayer = New Solroza.Banking.CBS.CBSData.DataCommon
        Try
            ' Same override of pExchange by the script's own exchange as on the purchase path.
            rs = DbDataLayer.OpenDataTable("Select * From ShareScriptMaster where scriptcode = '" & Replace(pScript, "'", "''") & "'", rs, "", True)
            If rs.Rows.Count > 0 Then
                pExchange = GetIntegerValue(rs.Rows(0)("StockExchg"))
            End If
            rs = Nothing
            rs = New DataTable
            rs = DbDataLayer.OpenDataTable("select * from ExchangeDetails where ExchangeCode=" & pExchange, rs, "", True)
            If rs.Rows.Count = 0 Then
                sError = "Exchange Details - This Facility Is Temporary Not Available."
                Return False
            Else
                intParkingGLAcno = Val(rs.Rows(0).Item("ExchangeParkingGLAcno").ToString())
                intBrokeragePLAcno = Val(rs.Rows(0).Item("ExchangeBrokeragePLAcno").ToString())
                intBrokerageAmount = Math.Round((intSharePurchase * Val(rs.Rows(0).Item("BuyBrokerageRate").ToString())) / 100, 2)
            End If
            ' A zero or blank parking account from Val stops the sale before any leg.
            If intParkingGLAcno <= 0 Then
                sError = "Exchange Account - This Facility Is Temporary Not Available."
                Return False
            End If

            ' Same rounding as the purchase; for example 20 × 50.125 gives 1002.50.
            intSharePurchase = Math.Round(pQty * pRate, 2)

            If intBrokeragePLAcno = 0 Then
                intBrokerageAmount = 0
            End If


            ' Same two passes: every leg is validated first, and the legs are inserted only when
            ' blnPosting is True.
            Do
                If blnFirst = True And blnPosting = False Then
                    Return True
                End If

                ' Unlike the purchase path, the party account is checked before the
                ' bDailyTransactions object is created.
                objAcc = New bAccounts
                'GL Head wise transaction enable
                If objAcc.GetRecord(pPartyAcno, Nothing, 0, 0, True, True) = False Then
                    Return False
                End If
                objDailyTrn = New bDailyTransactions
                With objDailyTrn
                    .AcNo = pPartyAcno
                    .BranchCode = pBranchCode
                    .CurrencyCode = objAcc.CurrencyCode
                    .TrnDate = gWorkingDateOfHO
                    .Amount = intSharePurchase + intBrokerageAmount
                    ' On a sale the party leg is a credit.
                    .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                    .TrnType = Enums.EnumClass.TransactionTypeEnum.CLEARING
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher
                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Investment
                    .OperatorID = 1
                    .EntryNode = 1
                    .Supervisor = 1
                    .AuthorisationNode = 1
                    .AuthorisationTime = Date.Now
                    .Particulars = "Share script purchase : " & pScript & " Qty " & pQty & " Rate " & pRate.ToString("0.00")
                    .ServiceTaxVoucherInfo = strServiceTaxVoucherInfo
                    .TrnProcessType = EnumClass.TransProcessEnum.BatchProcessing
                    .TDBatchNumber = intTDBatchNo
                    .ScrollID = intScrollId
                    .ChequeDate = gWorkingDateOfHO
                    If blnFirst = True Then
                        ' The batch and scroll numbers from the party insert are passed back and
                        ' reused by the later legs.
                        Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                        intTDBatchNo = .TDBatchNumber
                        intScrollId = .ScrollID

                    Else
                        If Not .IsValid Then
                            sError = "Trading Account msg " & .ErrorStr
                            Return False
                        End If
                    End If
                    ' Taken from the party leg before later legs reset TrnAuto.
                    intAuto = .TrnAuto
                End With


                If objAcc.GetRecord(intParkingGLAcno, Nothing, 0, 0, True, True) = False Then
                    Return False
                End If
                With objDailyTrn
                    ' A new row for the parking leg; unset fields carry over from the party leg.
                    .TrnAuto = 0
                    .AcNo = intParkingGLAcno
                    .Amount = intSharePurchase
                    .CurrencyCode = objAcc.CurrencyCode
                    ' The parking account is debited with the value alone, without brokerage.
                    .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher
                    .Particulars = "Trading Account : " & pPartyAcno & ",Share script purchase : " & pScript & " Qty " & pQty & " Rate " & pRate.ToString("0.00")
                    .ServiceTaxVoucherInfo = ""
                    .TDBatchNumber = intTDBatchNo
                    .ScrollID = intScrollId
                    If blnFirst = True Then
                        Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    Else
                        If Not .IsValid Then
                            sError = "Exchange Account - " & .ErrorStr
                            Return False
                        End If
                    End If

                    ' With no brokerage, the parking leg ends the pass, as on the purchase path.
                    If intBrokerageAmount <= 0 Then
                        If blnFirst = True Then
                            blnProcessOK = True
                            Exit Do
                        Else
                            blnFirst = True
                        End If
                    Else
                        ' objAcc is not reloaded here, so CurrencyCode stays the parking
                        ' account's.
                        .TrnAuto = 0
                        .AcNo = intBrokeragePLAcno
                        .Amount = intBrokerageAmount
                        .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                        .VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher
                        .Particulars = "Buy Brokerage " & pPartyAcno & ",Share script purchase : " & pScript & " Qty " & pQty & " Rate " & pRate.ToString("0.00")
                        .ServiceTaxVoucherInfo = ""
                        .TDBatchNumber = intTDBatchNo
                        .ScrollID = intScrollId
                        If blnFirst = True Then
                            Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                            blnProcessOK = True
                            Exit Do
                        Else
                            If Not .IsValid Then
                                sError = "Brockerage Account - " & .ErrorStr
                                Return False
                            End If
                            blnFirst = True
                        End If
                    End If
                End With
            Loop
            ' Reached only through Exit Do after the inserts, where blnProcessOK is True.
            SaleVoucherProcess = blnProcessOK
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SalesVoucherProcess", gModuleName)
        Finally
            ' Released on every exit path, including the early Returns.
            objDailyTrn = Nothing
        End Try
    End Function
End Class
