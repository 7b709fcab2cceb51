''' <summary>
''' Holds one selected-bid record as typed properties and moves it between those properties and a
''' DataTable from CBSData.dTrnSelectedBid. The GetRecord methods load rsMain from the data layer,
''' and FillProperties copies its first row into the fields. InsertUpdateRecord copies the
''' properties back with FillRs and hands the whole table to the data layer to save. rsMain is the
''' state these methods share, so a save after a load writes into the table that was loaded, while
''' an insert first appends a row numbered by GetAutoNo. The receive and payment list methods pass
''' straight through to the data layer and return its tables.
''' </summary>
Public Class bTrnSelectedBid
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnSelectedBid"

    'Private Variables
    Private rsMain As DataTable
    ''' <summary>
    ''' Row created and appended to rsMain in the insert path of InsertUpdateRecord, where it
    ''' receives its Auto number.
    ''' </summary>
    Private dr As DataRow
    'Error String
    Public strError As String
    '/// Other Spec Variables and Properties
    'Auto
    Private mvarAuto As Integer
    'AuctionDate
    Private mvarAuctionDate As Object
    'AuctionNumber
    Private mvarAuctionNumber As Double
     'LicenseNumber
    Private mvarLicenseNumber As String
    'BidFormNumber
    Private mvarBidFormNumber As Double
    'Amount
    Private mvarAmount As Double
    'Rate
    Private mvarRate As Double
    'BranchCode
    Private mvarBranchCode As Integer
    'IsReceive
    Private mvarIsReceive As Integer
    'ReceiveNode
    Private mvarReceiveNode As Integer
    'ReceiveOpr
    Private mvarReceiveOpr As Integer
    'ReceiveSpr
    Private mvarReceiveSpr As Integer
    'ReceiveDate
    Private mvarReceiveDate As Object
    'AuthoReceiveDate
    Private mvarAuthoReceiveDate As Object
    'AuthoReceiveNode
    Private mvarAuthoReceiveNode As Integer
    'ReceiveDailyAuto
    Private mvarReceiveDailyAuto As Integer
    'ReceiveCashierAuto
    Private mvarReceiveCashierAuto As Integer
    'IsPayment
    Private mvarIsPayment As Integer
    'PaymentNode
    Private mvarPaymentNode As Integer
    'PaymentOpr
    Private mvarPaymentOpr As Integer
    'PaymentSpr
    Private mvarPaymentSpr As Integer
    'PaymentDate
    Private mvarPaymentDate As Object
    'AuthoPaymentDate
    Private mvarAuthoPaymentDate As Object
    'AuthoPaymentNode
    Private mvarAuthoPaymentNode As Integer
    'PaymentDailyAuto
    Private mvarPaymentDailyAuto As Integer
    'PaymentCashierAuto
    Private mvarPaymentCashierAuto As Integer

    Public ErrorStr As String

    ''' <summary>
    ''' Auto is read from the loaded row but never written back by FillRs; the column is set only in
    ''' the insert path of InsertUpdateRecord, from GetAutoNo.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' The date properties are typed Object so they can carry DBNull.Value or Nothing as well as a
    ''' date; FillRs tests each with IsDateNull before saving it.
    ''' </summary>
    Public Property AuctionDate() As Object
        Get
            AuctionDate = mvarAuctionDate
        End Get
        Set(ByVal Value As Object)
            mvarAuctionDate = Value
        End Set
    End Property
    Public Property AuctionNumber() As Double
        Get
            AuctionNumber = mvarAuctionNumber
        End Get
        Set(ByVal Value As Double)
            mvarAuctionNumber = Value
        End Set
    End Property
    Public Property LicenseNumber() As String
        Get
            LicenseNumber = mvarLicenseNumber
        End Get
        Set(ByVal Value As String)
            mvarLicenseNumber = Value
        End Set
    End Property
    Public Property BidFormNumber() As Double
        Get
            BidFormNumber = mvarBidFormNumber
        End Get
        Set(ByVal Value As Double)
            mvarBidFormNumber = Value
        End Set
    End Property
    Public Property Amount() As Double
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Double)
            mvarAmount = Value
        End Set
    End Property
    Public Property Rate() As Double
        Get
            Rate = mvarRate
        End Get
        Set(ByVal Value As Double)
            mvarRate = Value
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
    ''' <summary>
    ''' IsReceive and the Receive fields after it are saved as DBNull when they are zero or below,
    ''' so a 0 here stands for an empty column in the table.
    ''' </summary>
    Public Property IsReceive() As Integer
        Get
            IsReceive = mvarIsReceive
        End Get
        Set(ByVal Value As Integer)
            mvarIsReceive = Value
        End Set
    End Property
    Public Property ReceiveNode() As Integer
        Get
            ReceiveNode = mvarReceiveNode
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveNode = Value
        End Set
    End Property
    Public Property ReceiveOpr() As Integer
        Get
            ReceiveOpr = mvarReceiveOpr
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveOpr = Value
        End Set
    End Property
    Public Property ReceiveSpr() As Integer
        Get
            ReceiveSpr = mvarReceiveSpr
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveSpr = Value
        End Set
    End Property
    Public Property ReceiveDate() As Object
        Get
            ReceiveDate = mvarReceiveDate
        End Get
        Set(ByVal Value As Object)
            mvarReceiveDate = Value
        End Set
    End Property
    Public Property AuthoReceiveDate() As Object
        Get
            AuthoReceiveDate = mvarAuthoReceiveDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoReceiveDate = Value
        End Set
    End Property
    Public Property AuthoReceiveNode() As Integer
        Get
            AuthoReceiveNode = mvarAuthoReceiveNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoReceiveNode = Value
        End Set
    End Property
    Public Property ReceiveDailyAuto() As Integer
        Get
            ReceiveDailyAuto = mvarReceiveDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveDailyAuto = Value
        End Set
    End Property
    Public Property ReceiveCashierAuto() As Integer
        Get
            ReceiveCashierAuto = mvarReceiveCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveCashierAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' IsPayment and the Payment fields after it follow the same rule as the Receive fields: zero
    ''' or below is saved as DBNull.
    ''' </summary>
    Public Property IsPayment() As Integer
        Get
            IsPayment = mvarIsPayment
        End Get
        Set(ByVal Value As Integer)
            mvarIsPayment = Value
        End Set
    End Property
    Public Property PaymentNode() As Integer
        Get
            PaymentNode = mvarPaymentNode
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentNode = Value
        End Set
    End Property
    Public Property PaymentOpr() As Integer
        Get
            PaymentOpr = mvarPaymentOpr
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentOpr = Value
        End Set
    End Property
    Public Property PaymentSpr() As Integer
        Get
            PaymentSpr = mvarPaymentSpr
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentSpr = Value
        End Set
    End Property
    Public Property PaymentDate() As Object
        Get
            PaymentDate = mvarPaymentDate
        End Get
        Set(ByVal Value As Object)
            mvarPaymentDate = Value
        End Set
    End Property
    Public Property AuthoPaymentDate() As Object
        Get
            AuthoPaymentDate = mvarAuthoPaymentDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoPaymentDate = Value
        End Set
    End Property
    Public Property AuthoPaymentNode() As Integer
        Get
            AuthoPaymentNode = mvarAuthoPaymentNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoPaymentNode = Value
        End Set
    End Property
    Public Property PaymentDailyAuto() As Integer
        Get
            PaymentDailyAuto = mvarPaymentDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentDailyAuto = Value
        End Set
    End Property
    Public Property PaymentCashierAuto() As Integer
        Get
            PaymentCashierAuto = mvarPaymentCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentCashierAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the first row of rsMain into the properties. A null becomes 0 for numbers, an empty
    ''' string for LicenseNumber and Nothing for the receive and payment dates. When rsMain is
    ''' Nothing or has no rows it does nothing, so the properties keep whatever values they held
    ''' before. Only row 0 is read, even when the table holds more rows.
    ''' </summary>
    Private Sub FillProperties()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                Me.Auto = IIf(IsDBNull(.Item("Auto")), DBNull.Value, .Item("Auto"))
                ' AuctionDate keeps DBNull.Value for a null, while the receive and payment dates
                ' below get Nothing; FillRs passes both kinds through IsDateNull.
                Me.AuctionDate = IIf(IsDBNull(.Item("AuctionDate")), DBNull.Value, .Item("AuctionDate"))
                Me.AuctionNumber = IIf(IsDBNull(.Item("AuctionNumber")), 0, .Item("AuctionNumber"))
                Me.LicenseNumber = IIf(IsDBNull(.Item("LicenseNumber")), "", .Item("LicenseNumber"))
                Me.BidFormNumber = IIf(IsDBNull(.Item("BidFormNumber")), 0, .Item("BidFormNumber"))
                Me.Amount = IIf(IsDBNull(.Item("Amount")), 0, .Item("Amount"))
                Me.Rate = IIf(IsDBNull(.Item("Rate")), 0, .Item("Rate"))
                Me.BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                Me.IsReceive = IIf(IsDBNull(.Item("IsReceive")), 0, .Item("IsReceive"))
                Me.ReceiveNode = IIf(IsDBNull(.Item("ReceiveNode")), 0, .Item("ReceiveNode"))
                Me.ReceiveOpr = IIf(IsDBNull(.Item("ReceiveOpr")), 0, .Item("ReceiveOpr"))
                Me.ReceiveSpr = IIf(IsDBNull(.Item("ReceiveSpr")), 0, .Item("ReceiveSpr"))
                Me.ReceiveDate = IIf(IsDBNull(.Item("ReceiveDate")), Nothing, .Item("ReceiveDate"))
                Me.AuthoReceiveDate = IIf(IsDBNull(.Item("AuthoReceiveDate")), Nothing, .Item("AuthoReceiveDate"))
                Me.AuthoReceiveNode = IIf(IsDBNull(.Item("AuthoReceiveNode")), 0, .Item("AuthoReceiveNode"))
                Me.ReceiveDailyAuto = IIf(IsDBNull(.Item("ReceiveDailyAuto")), 0, .Item("ReceiveDailyAuto"))
                Me.ReceiveCashierAuto = IIf(IsDBNull(.Item("ReceiveCashierAuto")), 0, .Item("ReceiveCashierAuto"))
                Me.IsPayment = IIf(IsDBNull(.Item("IsPayment")), 0, .Item("IsPayment"))
                Me.PaymentNode = IIf(IsDBNull(.Item("PaymentNode")), 0, .Item("PaymentNode"))
                Me.PaymentOpr = IIf(IsDBNull(.Item("PaymentOpr")), 0, .Item("PaymentOpr"))
                Me.PaymentSpr = IIf(IsDBNull(.Item("PaymentSpr")), 0, .Item("PaymentSpr"))
                Me.PaymentDate = IIf(IsDBNull(.Item("PaymentDate")), Nothing, .Item("PaymentDate"))
                Me.AuthoPaymentDate = IIf(IsDBNull(.Item("AuthoPaymentDate")), Nothing, .Item("AuthoPaymentDate"))
                Me.AuthoPaymentNode = IIf(IsDBNull(.Item("AuthoPaymentNode")), 0, .Item("AuthoPaymentNode"))
                Me.PaymentDailyAuto = IIf(IsDBNull(.Item("PaymentDailyAuto")), 0, .Item("PaymentDailyAuto"))
                Me.PaymentCashierAuto = IIf(IsDBNull(.Item("PaymentCashierAuto")), 0, .Item("PaymentCashierAuto"))

            End With
        End If
    End Sub
    ''' <summary>
    ''' Writes the properties into the first row of rsMain, the reverse of FillProperties. It exits
    ''' quietly when there is no table or no row, and it leaves the Auto column untouched.
    ''' </summary>
    Private Sub FillRs()
        Try


            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                .Item("AuctionDate") = IIf(IsDateNull(AuctionDate), DBNull.Value, AuctionDate)
                ' AuctionNumber, BidFormNumber, Amount, Rate and BranchCode are written as they
                ' stand. A null that FillProperties read in as 0 is therefore saved back as 0, not
                ' as DBNull.
                .Item("AuctionNumber") = Me.AuctionNumber
                ' An empty LicenseNumber is stored as DBNull, mirroring the empty string
                ' FillProperties gives for a null.
                .Item("LicenseNumber") = IIf(LicenseNumber = "", DBNull.Value, LicenseNumber)
                .Item("BidFormNumber") = Me.BidFormNumber
                .Item("Amount") = Me.Amount
                .Item("Rate") = Me.Rate
                .Item("BranchCode") = Me.BranchCode
                ' For these fields a value of 0 or less becomes DBNull. For example, a ReceiveNode
                ' read as null becomes 0 in FillProperties and returns to DBNull here; a value of
                ' 5 is saved as 5, and -3 is saved as DBNull.
                .Item("IsReceive") = IIf(Me.IsReceive <= 0, DBNull.Value, Me.IsReceive)
                .Item("ReceiveNode") = IIf(Me.ReceiveNode <= 0, DBNull.Value, Me.ReceiveNode)
                .Item("ReceiveOpr") = IIf(Me.ReceiveOpr <= 0, DBNull.Value, Me.ReceiveOpr)
                .Item("ReceiveSpr") = IIf(Me.ReceiveSpr <= 0, DBNull.Value, Me.ReceiveSpr)
                .Item("ReceiveDate") = IIf(IsDateNull(ReceiveDate), DBNull.Value, ReceiveDate)
                .Item("AuthoReceiveDate") = IIf(IsDateNull(AuthoReceiveDate), DBNull.Value, AuthoReceiveDate)
                .Item("AuthoReceiveNode") = IIf(Me.AuthoReceiveNode <= 0, DBNull.Value, Me.AuthoReceiveNode)
                .Item("ReceiveDailyAuto") = IIf(Me.ReceiveDailyAuto <= 0, DBNull.Value, Me.ReceiveDailyAuto)
                .Item("ReceiveCashierAuto") = IIf(Me.ReceiveCashierAuto <= 0, DBNull.Value, Me.ReceiveCashierAuto)
                .Item("IsPayment") = IIf(Me.IsPayment <= 0, DBNull.Value, Me.IsPayment)
                .Item("PaymentNode") = IIf(Me.PaymentNode <= 0, DBNull.Value, Me.PaymentNode)
                .Item("PaymentOpr") = IIf(Me.PaymentOpr <= 0, DBNull.Value, Me.PaymentOpr)
                .Item("PaymentSpr") = IIf(Me.PaymentSpr <= 0, DBNull.Value, Me.PaymentSpr)
                .Item("PaymentDate") = IIf(IsDateNull(PaymentDate), DBNull.Value, PaymentDate)
                .Item("AuthoPaymentDate") = IIf(IsDateNull(AuthoPaymentDate), DBNull.Value, AuthoPaymentDate)
                .Item("AuthoPaymentNode") = IIf(Me.AuthoPaymentNode <= 0, DBNull.Value, Me.AuthoPaymentNode)
                .Item("PaymentDailyAuto") = IIf(Me.PaymentDailyAuto <= 0, DBNull.Value, Me.PaymentDailyAuto)
                .Item("PaymentCashierAuto") = IIf(Me.PaymentCashierAuto <= 0, DBNull.Value, Me.PaymentCashierAuto)

            End With
        Catch ex As Exception
            ' Errors are passed to LANVOVEXError with the method name and g_modName before being
            ' thrown again, so the failing method can be identified.
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the record for pCode into rsMain and fills the properties, returning True when a row
    ''' came back. With no rows it exits with the default False and leaves the properties unchanged,
    ''' but rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Long) As Boolean
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            rsMain = objData.GetRecord(pCode)
            If rsMain.Rows.Count = 0 Then
                objData = Nothing
                Exit Function
            End If
            FillProperties()
            objData = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns its result. When no table is
    ''' loaded, or UpdateMode is Insert, it first loads with code 0 to get a table, appends a new
    ''' row and numbers it. Otherwise it updates the table loaded earlier. UpdateMode is passed
    ''' ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' GetRecord(0) replaces rsMain, so any record loaded before this call is no longer
                ' part of the table that will be saved.
                Me.GetRecord(0)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
                ' The number comes from a separate data-layer call made for this row, not from any
                ' value already held in the Auto property.
                dr.Item("Auto") = Me.GetAutoNo
            End If 'for a record that was inserted and quickly updated without getrecord
            ' FillRs runs after any new row is added and before the save, so the table sent to the
            ' data layer carries the current property values in its first row.
            FillRs()
            Return objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Asks the data layer for the next Auto number; InsertUpdateRecord calls it when adding a row.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            Return objData.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the given currency and branch. On an error the exception
    ''' is wrapped and thrown, so the initial Nothing in dt is never returned from a failure.
    ''' </summary>
    Public Function GetAuctionsForReceive(ByVal sCurrency As String, ByVal BranchCode As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            dt = objData.GetAuctionsForReceive(sCurrency, BranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuctionsForReceive", g_modName)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Payment counterpart of GetAuctionsForReceive. It takes the same currency and branch
    ''' arguments and gives the same pass-through result.
    ''' </summary>
    Public Function GetAuctionsForPayment(ByVal sCurrency As String, ByVal BranchCode As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            dt = objData.GetAuctionsForPayment(sCurrency, BranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuctionsForPayment", g_modName)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Passes the auction number straight to the data layer and returns its table of bids. Neither
    ''' rsMain nor the properties are touched, so a later save is not affected.
    ''' </summary>
    Public Function GetAuctionBidsForReceive(ByVal AuctionNo As Long) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            dt = objData.GetAuctionBidsForReceive(AuctionNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuctionBidsForReceive", g_modName)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Payment counterpart of GetAuctionBidsForReceive, likewise leaving rsMain and the properties
    ''' as they were.
    ''' </summary>
    Public Function GetAuctionBidsForPayment(ByVal AuctionNo As Long) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            dt = objData.GetAuctionBidsForPayment(AuctionNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuctionBidsForPayment", g_modName)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Loads into rsMain the record that matches the daily number, branch and receive date, then
    ''' fills the properties. It returns True whenever no exception occurs, even if no row matched.
    ''' In that case FillProperties leaves the previous property values in place, so the result
    ''' alone does not show whether a record was found.
    ''' </summary>
    Public Function GetRecordByReceiveDailyAuto(ByVal ReceiveDailyAuto As Long, ByVal BranchCode As Integer, ByVal ReceiveDate As Date) As Boolean
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            rsMain = objData.GetRecordByReceiveDailyAuto(ReceiveDailyAuto, BranchCode, ReceiveDate)
            FillProperties()
            objData = Nothing

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByReceiveDailyAuto", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Payment counterpart of GetRecordByReceiveDailyAuto. It also replaces rsMain and returns True
    ''' whether or not a row was found.
    ''' </summary>
    Public Function GetRecordByPaymentDailyAuto(ByVal PaymentDailyAuto As Long, ByVal BranchCode As Integer, ByVal PaymentDate As Date) As Boolean
        Try
            Dim objData As New CBSData.dTrnSelectedBid
            rsMain = objData.GetRecordByPaymentDailyAuto(PaymentDailyAuto, BranchCode, PaymentDate)
            FillProperties()
            objData = Nothing

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByPaymentDailyAuto", g_modName)
        End Try
    End Function

End Class
