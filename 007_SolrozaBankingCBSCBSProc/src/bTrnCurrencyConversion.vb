' Wraps a single currency conversion record for the business layer. The record is kept in the
' first row of the DataTable rsMain, and its columns are mirrored in the mvar fields. The three
' loaders fetch a table through dTrnCurrencyConversion and copy row 0 into the fields with
' FillProperties. InsertUpdateRecord works the other way: FillRs writes the fields into row 0, the
' table goes to the data class, and on success the fields are read back. Payment-status, list and
' auction-settlement methods skip this shared state, pass their arguments straight to the data
' class and return its result. Exceptions from loaders, saves and the Try bodies are rethrown
' through LANVOVEXError, tagged with a method name and g_modName.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bTrnCurrencyConversion
    Inherits BusinessCommon


    ''' <summary>
    ''' Module name passed to LANVOVEXError so wrapped exceptions show which class raised them.
    ''' </summary>
    Private Const g_modName As String = "bTrnCurrencyConversion"

    ''' <summary>
    ''' Record key read from the Auto column. FillRs never writes it back, so setting AutoID has no
    ''' effect on what InsertUpdateRecord saves.
    ''' </summary>
    Private mvarAuto As Int32
    Private mvarBranchCode As Int32
    Private mvarTrnDate As Date
    Private mvarAmount As Decimal

    Private mvarCurrencyCode As String
    Private mvarCurrencyAmount As Decimal
    Private mvarCurrencyRate As Decimal
    Private mvarToCurrencyCode As String
    Private mvarToCurrencyRate As Decimal
    Private mvarConvertRate As Decimal
    Private mvarConvertAmount As Decimal
    Private mvarDecimalAmount As Decimal
    Private mvarParticulars As String
    ''' <summary>
    ''' Receipt and payment cashier keys. A value of 0 is saved as DBNull, and a null column loads
    ''' back as 0.
    ''' </summary>
    Private mvarReceiptCashierAuto As Int32
    Private mvarPaymentCashierAuto As Int32
    Private mvarScrollID As Int32
    Private mvarTDBatchNumber As Int32
    Private mvarOperator As Int32
    Private mvarEntryNode As Int32
    Private mvarSupervisor As Int32
    Private mvarAuthoNode As Int32
    ''' <summary>
    ''' Status and PaymentDone are written as they are, so 0 is stored as 0 rather than as null.
    ''' </summary>
    Private mvarStatus As Int16
    Private mvarPaymentDone As Int16
    Private mvarIsOtherCurrency As Int16
    Private mvarOtherCurrencyRate As Decimal

    'properties for the currency conversion service
    Private mvarCableConvertAmount, mvarDiffExchangeAmount As Decimal
    Private mvarAuctionNumber As Integer
    Private mvarAuctiondate As Date
    Private mvarauctionauto As Integer
    Private mvarLicenseNumber As String
    ''' <summary>
    ''' Stored as a Byte, so the column value must fit 0 to 255 when it is loaded.
    ''' </summary>
    Private mvarSettleType As Byte
    Private mvarBidderNo As Integer

    ''' <summary>
    ''' Table from the most recent load, or the one built for an insert. FillProperties and FillRs
    ''' only ever touch Rows(0), and InsertUpdateRecord reuses this table in update mode.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Row appended to rsMain when InsertUpdateRecord runs in insert mode.
    ''' </summary>
    Dim dr As DataRow
    ''' <summary>
    ''' The setter only changes the field. The saved key is whatever the table and data class hold,
    ''' not this value.
    ''' </summary>
    Public Property AutoID() As Int32
        Get
            AutoID = mvarAuto
        End Get
        Set(Value As Int32)
            mvarAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The default Date value #12:00:00 AM# stands for no date: FillRs saves it as DBNull, and a
    ''' null column loads back as that value.
    ''' </summary>
    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(Value As Date)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty string is saved as DBNull, and null loads back as an empty string, so Nothing and
    ''' "" end up the same after a round trip.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property

    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property

    Public Property ToCurrencyCode() As String
        Get
            ToCurrencyCode = mvarToCurrencyCode
        End Get
        Set(Value As String)
            mvarToCurrencyCode = Value
        End Set
    End Property

    Public Property ToCurrencyRate() As Decimal
        Get
            ToCurrencyRate = mvarToCurrencyRate
        End Get
        Set(Value As Decimal)
            mvarToCurrencyRate = Value
        End Set
    End Property

    Public Property ConvertRate() As Decimal
        Get
            ConvertRate = mvarConvertRate
        End Get
        Set(Value As Decimal)
            mvarConvertRate = Value
        End Set
    End Property

    Public Property ConvertAmount() As Decimal
        Get
            ConvertAmount = mvarConvertAmount
        End Get
        Set(Value As Decimal)
            mvarConvertAmount = Value
        End Set
    End Property

    Public Property DecimalAmount() As Decimal
        Get
            DecimalAmount = mvarDecimalAmount
        End Get
        Set(Value As Decimal)
            mvarDecimalAmount = Value
        End Set
    End Property


    Public Property OperatorID() As Int32
        Get
            OperatorID = mvarOperator
        End Get
        Set(Value As Int32)
            mvarOperator = Value
        End Set
    End Property

    Public Property EntryNode() As Int32
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(Value As Int32)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthoNode() As Int32
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(Value As Int32)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property PaymentDone() As Int16
        Get
            PaymentDone = mvarPaymentDone
        End Get
        Set(Value As Int16)
            mvarPaymentDone = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(Value As String)
            mvarParticulars = Value
        End Set
    End Property

    ''' <summary>
    ''' ScrollID and TDBatchNumber are saved as they are, with no mapping from 0 to null.
    ''' </summary>
    Public Property ScrollID() As Int32
        Get
            ScrollID = mvarScrollID
        End Get
        Set(Value As Int32)
            mvarScrollID = Value
        End Set
    End Property

    Public Property TDBatchNumber() As Int32
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(Value As Int32)
            mvarTDBatchNumber = Value
        End Set
    End Property

    Public Property IsOtherCurrency() As Int16
        Get
            IsOtherCurrency = mvarIsOtherCurrency
        End Get
        Set(Value As Int16)
            mvarIsOtherCurrency = Value
        End Set
    End Property

    Public Property ReceiptCashierAuto() As Int32
        Get
            ReceiptCashierAuto = mvarReceiptCashierAuto
        End Get
        Set(Value As Int32)
            mvarReceiptCashierAuto = Value
        End Set
    End Property

    Public Property PaymentCashierAuto() As Int32
        Get
            PaymentCashierAuto = mvarPaymentCashierAuto
        End Get
        Set(Value As Int32)
            mvarPaymentCashierAuto = Value
        End Set
    End Property

    Public Property OtherCurrencyRate() As Decimal
        Get
            OtherCurrencyRate = mvarOtherCurrencyRate
        End Get
        Set(Value As Decimal)
            mvarOtherCurrencyRate = Value
        End Set
    End Property
    Public Property CableConvertAmount() As Decimal
        Get
            CableConvertAmount = mvarCableConvertAmount
        End Get
        Set(Value As Decimal)
            mvarCableConvertAmount = Value
        End Set
    End Property
    Public Property DiffExchangeAmount() As Decimal
        Get
            DiffExchangeAmount = mvarDiffExchangeAmount
        End Get
        Set(Value As Decimal)
            mvarDiffExchangeAmount = Value
        End Set
    End Property

    Public Property auctionauto() As Integer
        Get
            auctionauto = mvarauctionauto
        End Get
        Set(Value As Integer)
            mvarauctionauto = Value
        End Set
    End Property
    Public Property LicenseNumber() As String
        Get
            LicenseNumber = mvarLicenseNumber
        End Get
        Set(Value As String)
            mvarLicenseNumber = Value
        End Set
    End Property
    Public Property SettleType() As Byte
        Get
            SettleType = mvarSettleType
        End Get
        Set(Value As Byte)
            mvarSettleType = Value
        End Set
    End Property
    Public Property Auctiondate() As Date
        Get
            Auctiondate = mvarAuctiondate
        End Get
        Set(Value As Date)
            mvarAuctiondate = Value
        End Set
    End Property

    Public Property AuctionNumber() As Integer
        Get
            AuctionNumber = mvarAuctionNumber
        End Get
        Set(Value As Integer)
            mvarAuctionNumber = Value
        End Set
    End Property
    Public Property BidderNo() As Integer
        Get
            BidderNo = mvarBidderNo
        End Get
        Set(Value As Integer)
            mvarBidderNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields. A null column becomes 0, an empty string or the
    ''' default date. The method needs at least one row, which every caller checks with Rows.Count
    ''' before calling it. Every column named here must exist in the table, or the lookup throws.
    ''' Because IIf evaluates both branches, each null column is also read as DBNull before the
    ''' default is chosen; reading it does not throw. The result is then converted to the field's
    ''' type.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
            BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
            TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), #12:00:00 AM#, .Rows(0)("TrnDate"))
            Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))

            CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
            CurrencyAmount = IIf(IsDBNull(.Rows(0)("CurrencyAmount")), 0, .Rows(0)("CurrencyAmount"))
            CurrencyRate = IIf(IsDBNull(.Rows(0)("CurrencyRate")), 0, .Rows(0)("CurrencyRate"))
            ToCurrencyCode = IIf(IsDBNull(.Rows(0)("ToCurrencyCode")), "", .Rows(0)("ToCurrencyCode"))
            ToCurrencyRate = IIf(IsDBNull(.Rows(0)("ToCurrencyRate")), 0, .Rows(0)("ToCurrencyRate"))
            ConvertRate = IIf(IsDBNull(.Rows(0)("ConvertRate")), 0, .Rows(0)("ConvertRate"))
            ConvertAmount = IIf(IsDBNull(.Rows(0)("ConvertAmount")), 0, .Rows(0)("ConvertAmount"))
            DecimalAmount = IIf(IsDBNull(.Rows(0)("DecimalAmount")), 0, .Rows(0)("DecimalAmount"))


            ' Some columns are assigned straight to fields rather than through properties. The
            ' result is the same, since the setters only store the value.
            mvarParticulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
            mvarScrollID = IIf(IsDBNull(.Rows(0)("ScrollID")), 0, .Rows(0)("ScrollID"))
            mvarTDBatchNumber = IIf(IsDBNull(.Rows(0)("TDBatchNumber")), 0, .Rows(0)("TDBatchNumber"))
            OperatorID = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
            EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
            Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
            AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
            Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            PaymentDone = IIf(IsDBNull(.Rows(0)("PaymentDone")), 0, .Rows(0)("PaymentDone"))


            mvarIsOtherCurrency = IIf(IsDBNull(.Rows(0)("IsOtherCurrency")), 0, .Rows(0)("IsOtherCurrency"))
            mvarReceiptCashierAuto = IIf(IsDBNull(.Rows(0)("ReceiptCashierAuto")), 0, .Rows(0)("ReceiptCashierAuto"))
            mvarPaymentCashierAuto = IIf(IsDBNull(.Rows(0)("PaymentCashierAuto")), 0, .Rows(0)("PaymentCashierAuto"))
            mvarOtherCurrencyRate = IIf(IsDBNull(.Rows(0)("OtherCurrencyRate")), 0, .Rows(0)("OtherCurrencyRate"))

            mvarCableConvertAmount = IIf(IsDBNull(.Rows(0)("CableConvertAmount")), 0, .Rows(0)("CableConvertAmount"))
            mvarDiffExchangeAmount = IIf(IsDBNull(.Rows(0)("DiffExchangeAmount")), 0, .Rows(0)("DiffExchangeAmount"))

            mvarauctionauto = IIf(IsDBNull(.Rows(0)("auctionauto")), 0, .Rows(0)("auctionauto"))
            mvarAuctiondate = IIf(IsDBNull(.Rows(0)("Auctiondate")), #12:00:00 AM#, .Rows(0)("Auctiondate"))
            mvarAuctionNumber = IIf(IsDBNull(.Rows(0)("AuctionNumber")), 0, .Rows(0)("AuctionNumber"))
            mvarLicenseNumber = IIf(IsDBNull(.Rows(0)("LicenseNumber")), "", .Rows(0)("LicenseNumber"))
            mvarBidderNo = IIf(IsDBNull(.Rows(0)("BidderNo")), 0, .Rows(0)("BidderNo"))
            mvarSettleType = IIf(IsDBNull(.Rows(0)("SettleType")), 0, .Rows(0)("SettleType"))
        End With
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties, writing the fields into rsMain.Rows(0). For example, BranchCode 0
    ''' is saved as DBNull and reloads as 0. Amounts, rates, ScrollID, Status, PaymentDone and the
    ''' auction columns are written as they are. The Auto column is left untouched.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            ' Zero codes and empty strings become DBNull here, matching the defaults
            ' FillProperties uses for null columns.
            .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0)("TrnDate") = IIf(TrnDate = #12:00:00 AM#, DBNull.Value, TrnDate)
            .Rows(0)("Amount") = Amount

            .Rows(0)("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
            .Rows(0)("CurrencyAmount") = CurrencyAmount
            .Rows(0)("CurrencyRate") = CurrencyRate
            .Rows(0)("ToCurrencyCode") = IIf(ToCurrencyCode = "", DBNull.Value, ToCurrencyCode)
            .Rows(0)("ToCurrencyRate") = ToCurrencyRate
            .Rows(0)("ConvertRate") = ConvertRate
            .Rows(0)("ConvertAmount") = ConvertAmount
            .Rows(0)("DecimalAmount") = DecimalAmount
            .Rows(0)("Particulars") = IIf(mvarParticulars = "", DBNull.Value, mvarParticulars)
            .Rows(0)("ScrollID") = mvarScrollID
            .Rows(0)("TDBatchNumber") = mvarTDBatchNumber
            .Rows(0)("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
            .Rows(0)("Status") = Status
            .Rows(0)("PaymentDone") = PaymentDone

            .Rows(0)("IsOtherCurrency") = mvarIsOtherCurrency
            ' As with Operator and Supervisor, a cashier key of 0 becomes DBNull.
            .Rows(0)("ReceiptCashierAuto") = IIf(mvarReceiptCashierAuto = 0, DBNull.Value, mvarReceiptCashierAuto)
            .Rows(0)("PaymentCashierAuto") = IIf(mvarPaymentCashierAuto = 0, DBNull.Value, mvarPaymentCashierAuto)
            .Rows(0)("OtherCurrencyRate") = mvarOtherCurrencyRate

            .Rows(0)("CableConvertAmount") = mvarCableConvertAmount
            .Rows(0)("DiffExchangeAmount") = mvarDiffExchangeAmount


            ' Auction columns are written without null mapping except Auctiondate. An empty
            ' LicenseNumber is therefore stored as an empty string, unlike CurrencyCode.
            .Rows(0)("auctionauto") = mvarauctionauto
            .Rows(0)("Auctiondate") = IIf(mvarAuctiondate = #12:00:00 AM#, DBNull.Value, mvarAuctiondate)
            .Rows(0)("AuctionNumber") = mvarAuctionNumber
            .Rows(0)("LicenseNumber") = mvarLicenseNumber
            .Rows(0)("BidderNo") = mvarBidderNo
            .Rows(0)("SettleType") = mvarSettleType
        End With
    End Sub

    ''' <summary>
    ''' Loads the record matching Auto and branch into rsMain. It returns True only when at least
    ''' one row comes back. Otherwise it returns False, and the fields keep their earlier values
    ''' even though rsMain now holds the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int32, ByVal pBranchCode As Int32) As Boolean
        Try
            Dim db As New dTrnCurrencyConversion
            rsMain = db.GetRecord(pAuto, pBranchCode)

            ' Only row 0 is used, even if the query returns several rows.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            db = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The key is taken as Int64, while the field it fills is Int32, so a loaded value must fit
    ''' Int32. Errors are reported under the method name GetRecord.
    ''' </summary>
    Public Function GetRecordByPaymentCashierAuto(ByVal pPaymentCashierAuto As Int64, ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As Boolean
        Try
            Dim db As New dTrnCurrencyConversion
            rsMain = db.GetRecordByPaymentCashierAuto(pPaymentCashierAuto, pTrnDate, pBranchCode)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByPaymentCashierAuto = True
            End If
            db = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the payment-cashier lookup, keyed on the receipt cashier, trade date and
    ''' branch. Errors are also tagged GetRecord.
    ''' </summary>
    Public Function GetRecordByReceiptCashierAuto(ByVal pReceiptCashierAuto As Int64, ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As Boolean
        Try
            Dim db As New dTrnCurrencyConversion
            rsMain = db.GetRecordByReceiptCashierAuto(pReceiptCashierAuto, pTrnDate, pBranchCode)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByReceiptCashierAuto = True
            End If
            db = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the fields through the data class and returns its result. In update mode it writes
    ''' into row 0 of the table from the last load, so a loader should normally run first for the
    ''' record being changed. UpdateMode is passed ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim db As New dTrnCurrencyConversion
            ' This runs for an insert, or when nothing has been loaded yet. The new DataTable is
            ' then replaced by whatever GetRecord returns for Auto 0 in the current branch, and
            ' GetRecord's True or False result is ignored. Because Or evaluates both operands, the
            ' mode is tested even when rsMain is Nothing.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, mvarBranchCode)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The appended row becomes Rows(0), and so the row FillRs fills, only when the
                ' table loaded for Auto 0 was empty. For example, with 0 loaded rows the new row
                ' is index 0. With 1 loaded row, FillRs would overwrite that existing row instead.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The whole table is handed over, and the data class decides how each row is
            ' persisted.
            InsertUpdateRecord = db.InsertUpdateRecord(rsMain)
            db = Nothing
            ' On success the fields are re-read from Rows(0), so they pick up whatever the data
            ' class left in that row. The null-to-default mapping is applied again.
            If InsertUpdateRecord Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through that marks one record as paid, identified by branch, record number, trade date
    ''' and payment cashier. The data object is created outside the Try, so a failure in its
    ''' constructor is not wrapped. The record held in rsMain is not touched.
    ''' </summary>
    Public Function UpdatePaymentStatus_Done(ByVal pBranchCode As Integer, ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pPaymentCashierAuto As Integer) As Boolean
        Dim db As New dTrnCurrencyConversion
        Try
            UpdatePaymentStatus_Done = db.UpdatePaymentStatus_Done(pBranchCode, pAutoNo, pTrnDate, pPaymentCashierAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentStatus_Done", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through for the reverse operation. Unlike the Done call, it takes no record number,
    ''' only branch, trade date and payment cashier.
    ''' </summary>
    Public Function UpdatePaymentStatus_Revers(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pPaymentCashierAuto As Integer) As Boolean
        Dim db As New dTrnCurrencyConversion
        Try
            UpdatePaymentStatus_Revers = db.UpdatePaymentStatus_Revers(pBranchCode, pTrnDate, pPaymentCashierAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentStatus_Revers", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data class's table for the branch and currency directly. Neither rsMain nor the
    ''' fields are changed.
    ''' </summary>
    Public Function GetListForPayment(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim db As New dTrnCurrencyConversion
        Try
            GetListForPayment = db.GetListForPayment(pBranchCode, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayment", g_modName)
        End Try
    End Function
    'Whenever auction is settled.Updates the currency conversion table with  selected auction header info and amout
    Public Function UpdateauctionSettlement(ByVal intAuctionAuto As Integer, ByVal dtAuctiondate As Date, ByVal intAuctionNumber As Integer, ByVal decSettleAmt As Decimal, ByVal bytSetlleType As Byte) As Boolean
        Dim db As New dTrnCurrencyConversion
        Try
            UpdateauctionSettlement = db.UpdateauctionSettlement(intAuctionAuto, dtAuctiondate, intAuctionNumber, decSettleAmt, bytSetlleType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateauctionSettlement", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same parameter list as UpdateauctionSettlement but forwarded to
    ''' UpdateauctionSettlementforPass. Its error tag ends with a space.
    ''' </summary>
    Public Function UpdateauctionSettlementPass(ByVal intAuctionAuto As Integer, ByVal dtAuctiondate As Date, ByVal intAuctionNumber As Integer, ByVal decSettleAmt As Decimal, ByVal bytSetlleType As Byte) As Boolean
        Dim db As New dTrnCurrencyConversion
        Try
            UpdateauctionSettlementPass = db.UpdateauctionSettlementforPass(intAuctionAuto, dtAuctiondate, intAuctionNumber, decSettleAmt, bytSetlleType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateauctionSettlementPass ", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same arguments again, forwarded to the reject variant in the data class.
    ''' </summary>
    Public Function UpdateauctionSettlementforReject(ByVal intAuctionAuto As Integer, ByVal dtAuctiondate As Date, ByVal intAuctionNumber As Integer, ByVal decSettleAmt As Decimal, ByVal bytSetlleType As Byte) As Boolean
        Dim db As New dTrnCurrencyConversion
        Try
            UpdateauctionSettlementforReject = db.UpdateauctionSettlementforReject(intAuctionAuto, dtAuctiondate, intAuctionNumber, decSettleAmt, bytSetlleType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateauctionSettlementforReject", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same arguments again, forwarded to the direct-pass variant. None of the four auction calls
    ''' update the auction fields held by this object.
    ''' </summary>
    Public Function UpdateauctionSettlementforDirectPass(ByVal intAuctionAuto As Integer, ByVal dtAuctiondate As Date, ByVal intAuctionNumber As Integer, ByVal decSettleAmt As Decimal, ByVal bytSetlleType As Byte) As Boolean
        Dim db As New dTrnCurrencyConversion
        Try
            UpdateauctionSettlementforDirectPass = db.UpdateauctionSettlementforDirectPass(intAuctionAuto, dtAuctiondate, intAuctionNumber, decSettleAmt, bytSetlleType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateauctionSettlementforDirectPass", g_modName)
        End Try
    End Function

End Class
