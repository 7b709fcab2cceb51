' Holds one CPCSBills row as properties and moves it between those properties and the rsMain
' DataTable, which the dCPCSBills data object reads and saves. GetRecord or GetRecordForPayment
' loads the table and copies row 0 into the fields through FillProperties. InsertUpdateRecord
' copies the fields back into row 0 through FillRs and hands the table to the data object, so an
' update needs a loader to run first on the same instance. PassEntry and RejectEntry use that
' load-change-save path to set the authorisation fields, and IsValidEntry checks a filled-in bill
' before it is saved. GetIntDaysRateAmount works out interest from a paid bill using slab rates
' from bCPCSParameters. Business failures come back through ErrorStr or an out parameter, while
' exceptions are rethrown wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCPCSBills
    Inherits BusinessCommon

    '********************************************************************************
    ' Module Name:     Business Class Module
    ' Function:        Performing Business Transaction like Insert, Update and
    '                   others if any for table CPCSBills
    '
    '********************************************************************************
#Region "Modular level declaration - Enumerators, Constants and Variables"

    ''' <summary>
    ''' Each Catch in this class passes this name to LANVOVEXError along with its method name, so
    ''' wrapped exceptions identify where they came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." & "bCPCSBills"

#End Region

#Region "Class level enumerations, variables and collection declarations"

    ''' <summary>
    ''' The working table, whose row 0 is the record the properties mirror. GetRecord and
    ''' GetRecordForPayment set it, InsertUpdateRecord creates it empty when it is still Nothing,
    ''' and both FillProperties and FillRs read it, so loading and saving must happen on the same
    ''' instance.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Receives user-facing messages on business failures. IsValidEntry clears it and then appends
    ''' to it, while GetRecord, GetRecordForPayment, PassEntry and RejectEntry overwrite it, and a
    ''' True result elsewhere leaves any earlier message in place.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' One data-access object per instance, created along with this object and reached through
    ''' objData.
    ''' </summary>
    Private __objData As New dCPCSBills
#End Region

#Region "Data access object and Property to access Properties of the class"

    Private ReadOnly Property objData() As dCPCSBills
        Get
            Return __objData
        End Get
    End Property

    Private mvarAutoNo As Integer
    ''' <summary>
    ''' FillProperties loads this value from the row, but FillRs does not write it back, so changing
    ''' it does not change which row gets saved; the saved row is the one rsMain already holds.
    ''' </summary>
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Private mvarCPCSAcNo As Long
    Public Property CPCSAcNo() As Long
        Get
            CPCSAcNo = mvarCPCSAcNo
        End Get
        Set(ByVal Value As Long)
            mvarCPCSAcNo = Value
        End Set
    End Property

    Private mvarBillNo As String
    Public Property BillNo() As String
        Get
            BillNo = mvarBillNo
        End Get
        Set(ByVal Value As String)
            mvarBillNo = Value
        End Set
    End Property

    Private mvarBillAmount As Decimal
    Public Property BillAmount() As Decimal
        Get
            BillAmount = mvarBillAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarBillAmount = Value
        End Set
    End Property

    Private mvarBillDate As Object
    ''' <summary>
    ''' Date fields are typed Object so they can carry whatever GetDateFromDB returns for a NULL
    ''' column; IsDateNull tests them, and GetDateForDB converts them back when saving.
    ''' </summary>
    Public Property BillDate() As Object
        Get
            BillDate = mvarBillDate
        End Get
        Set(ByVal Value As Object)
            mvarBillDate = Value
        End Set
    End Property

    Private mvarSupplierCode As Integer
    Public Property SupplierCode() As Integer
        Get
            SupplierCode = mvarSupplierCode
        End Get
        Set(ByVal Value As Integer)
            mvarSupplierCode = Value
        End Set
    End Property

    Private mvarChequeNo As Integer
    ''' <summary>
    ''' GetRecordForPayment uses this with CPCSAcNo to find a bill, and IsValidEntry passes it to
    ''' bDailyTransactions for cheque validation.
    ''' </summary>
    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNo = Value
        End Set
    End Property

    Private mvarChequeDate As Object
    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarChequeDate = Value
        End Set
    End Property

    Private mvarNoOfDays As Integer
    ''' <summary>
    ''' A NULL column is read as 0, and IsValidEntry rejects 0.
    ''' </summary>
    Public Property NoOfDays() As Integer
        Get
            NoOfDays = mvarNoOfDays
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfDays = Value
        End Set
    End Property

    Private mvarMarginPer As Decimal
    Public Property MarginPer() As Decimal
        Get
            MarginPer = mvarMarginPer
        End Get
        Set(ByVal Value As Decimal)
            mvarMarginPer = Value
        End Set
    End Property

    Private mvarMarginAmount As Decimal
    Public Property MarginAmount() As Decimal
        Get
            MarginAmount = mvarMarginAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarMarginAmount = Value
        End Set
    End Property

    Private mvarPurchaseAmount As Decimal
    ''' <summary>
    ''' The base amount that GetIntDaysRateAmount charges interest on.
    ''' </summary>
    Public Property PurchaseAmount() As Decimal
        Get
            PurchaseAmount = mvarPurchaseAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPurchaseAmount = Value
        End Set
    End Property

    Private mvarDueDate As Object
    Public Property DueDate() As Object
        Get
            DueDate = mvarDueDate
        End Get
        Set(ByVal Value As Object)
            mvarDueDate = Value
        End Set
    End Property

    Private mvarEntryOpr As Integer
    ''' <summary>
    ''' PassEntry compares this with the authorising operator. A NULL column is read as 0, and
    ''' FillRs writes 0 back as 0, not as NULL.
    ''' </summary>
    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property

    Private mvarEntryDate As Object
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Private mvarEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Private mvarAuthoOpr As Integer
    ''' <summary>
    ''' For this field and for each node, branch, daily-auto, scroll and batch field below, a NULL
    ''' column is read as 0 and a value of 0 or less is saved as NULL, so an unset value round-trips
    ''' as 0.
    ''' </summary>
    Public Property AuthoOpr() As Integer
        Get
            AuthoOpr = mvarAuthoOpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoOpr = Value
        End Set
    End Property

    Private mvarAuthoNode As Integer
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Private mvarAuthoDate As Object
    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property

    Private mvarStatus As Integer
    ''' <summary>
    ''' InsertUpdateRecord sets this to 0 on insert and RejectEntry sets it to 9;
    ''' GetIntDaysRateAmount requires 1 before it computes interest.
    ''' </summary>
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Private mvarAuthorised As Integer
    ''' <summary>
    ''' This is 0 on insert. PassEntry and RejectEntry both set it to 1 and both refuse a record
    ''' that already has 1, so a rejected bill cannot be passed later.
    ''' </summary>
    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    Private mvarPaymentDate As Object
    ''' <summary>
    ''' The start date for the interest day count; GetIntDaysRateAmount refuses a bill whose
    ''' PaymentDate is null.
    ''' </summary>
    Public Property PaymentDate() As Object
        Get
            PaymentDate = mvarPaymentDate
        End Get
        Set(ByVal Value As Object)
            mvarPaymentDate = Value
        End Set
    End Property

    Private mvarPaymentOpr As Integer
    Public Property PaymentOpr() As Integer
        Get
            PaymentOpr = mvarPaymentOpr
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentOpr = Value
        End Set
    End Property

    Private mvarPaymentNode As Integer
    Public Property PaymentNode() As Integer
        Get
            PaymentNode = mvarPaymentNode
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentNode = Value
        End Set
    End Property

    Private mvarReceiveDate As Object
    Public Property ReceiveDate() As Object
        Get
            ReceiveDate = mvarReceiveDate
        End Get
        Set(ByVal Value As Object)
            mvarReceiveDate = Value
        End Set
    End Property

    Private mvarReceiveOpr As Integer
    Public Property ReceiveOpr() As Integer
        Get
            ReceiveOpr = mvarReceiveOpr
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveOpr = Value
        End Set
    End Property

    Private mvarReceiveNode As Integer
    Public Property ReceiveNode() As Integer
        Get
            ReceiveNode = mvarReceiveNode
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveNode = Value
        End Set
    End Property

    Private mvarPaymentBranchCode As Integer
    Public Property PaymentBranchCode() As Integer
        Get
            PaymentBranchCode = mvarPaymentBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentBranchCode = Value
        End Set
    End Property

    Private mvarPaymentDailyAuto As Integer
    Public Property PaymentDailyAuto() As Integer
        Get
            PaymentDailyAuto = mvarPaymentDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentDailyAuto = Value
        End Set
    End Property

    Private mvarPaymentScrollID As Integer
    Public Property PaymentScrollID() As Integer
        Get
            PaymentScrollID = mvarPaymentScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentScrollID = Value
        End Set
    End Property

    Private mvarPaymentTDBatchID As Integer
    Public Property PaymentTDBatchID() As Integer
        Get
            PaymentTDBatchID = mvarPaymentTDBatchID
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentTDBatchID = Value
        End Set
    End Property

    Private mvarReceiveBranchCode As Integer
    Public Property ReceiveBranchCode() As Integer
        Get
            ReceiveBranchCode = mvarReceiveBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveBranchCode = Value
        End Set
    End Property

    Private mvarReceiveDailyAuto As Integer
    Public Property ReceiveDailyAuto() As Integer
        Get
            ReceiveDailyAuto = mvarReceiveDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveDailyAuto = Value
        End Set
    End Property

    Private mvarReceiveScrollID As Integer
    Public Property ReceiveScrollID() As Integer
        Get
            ReceiveScrollID = mvarReceiveScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveScrollID = Value
        End Set
    End Property

    Private mvarReceiveTDBatchID As Integer
    Public Property ReceiveTDBatchID() As Integer
        Get
            ReceiveTDBatchID = mvarReceiveTDBatchID
        End Get
        Set(ByVal Value As Integer)
            mvarReceiveTDBatchID = Value
        End Set
    End Property

    Private mvarIntDays As Integer
    Public Property IntDays() As Integer
        Get
            IntDays = mvarIntDays
        End Get
        Set(ByVal Value As Integer)
            mvarIntDays = Value
        End Set
    End Property

    Private mvarIntRate As Decimal
    ''' <summary>
    ''' A NULL column reads as 0 because Nothing assigned to a Decimal is 0, and a value of 0 or
    ''' less is saved as NULL.
    ''' </summary>
    Public Property IntRate() As Decimal
        Get
            IntRate = mvarIntRate
        End Get
        Set(ByVal Value As Decimal)
            mvarIntRate = Value
        End Set
    End Property

    Private mvarIntAmount As Decimal
    Public Property IntAmount() As Decimal
        Get
            IntAmount = mvarIntAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarIntAmount = Value
        End Set
    End Property

#End Region

#Region "Sub FillProperties()"

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields and ignores any further rows. With no table or no
    ''' rows it returns without touching the fields, so they keep their earlier values.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                Exit Sub
            End If

            FillProperties(rsMain.Rows(0))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

#End Region

#Region "Sub FillProperties(dr as DataRow)"

    ''' <summary>
    ''' AutoNo, BranchCode, CPCSAcNo, BillAmount, ChequeNo, MarginPer, MarginAmount and
    ''' PurchaseAmount have no null check. A NULL in any of them makes the conversion throw, and the
    ''' error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As System.Data.DataRow)

        ' A Nothing row leaves every field unchanged. A column name missing from the row's table
        ' throws, and that error is wrapped like any other.
        Try
            If IsNothing(dr) Then
                Exit Sub
            End If

            mvarAutoNo = CInt(dr("AutoNo"))
            mvarBranchCode = CInt(dr("BranchCode"))
            mvarCPCSAcNo = CLng(dr("CPCSAcNo"))
            ' ToString turns a DBNull BillNo into an empty string, which IsValidEntry then reports
            ' as missing.
            mvarBillNo = dr("BillNo").ToString
            mvarBillAmount = CDec(dr("BillAmount"))
            ' GetDateFromDB receives the raw column value, so NULL dates are handled inside it
            ' rather than by an IsNull check here.
            mvarBillDate = GetDateFromDB(dr("BillDate"))
            ' NULL becomes 0 here, but FillRs writes 0 back as 0 rather than NULL, so a NULL
            ' SupplierCode becomes 0 after a load and save.
            If dr.IsNull("SupplierCode") Then
                mvarSupplierCode = 0
            Else
                mvarSupplierCode = CInt(dr("SupplierCode"))
            End If
            mvarChequeNo = CInt(dr("ChequeNo"))
            mvarChequeDate = GetDateFromDB(dr("ChequeDate"))
            If dr.IsNull("NoOfDays") Then
                mvarNoOfDays = 0
            Else
                mvarNoOfDays = CInt(dr("NoOfDays"))
            End If
            mvarMarginPer = CDec(dr("MarginPer"))
            mvarMarginAmount = CDec(dr("MarginAmount"))
            mvarPurchaseAmount = CDec(dr("PurchaseAmount"))
            mvarDueDate = GetDateFromDB(dr("DueDate"))
            If dr.IsNull("EntryOpr") Then
                mvarEntryOpr = 0
            Else
                mvarEntryOpr = CInt(dr("EntryOpr"))
            End If
            mvarEntryDate = GetDateFromDB(dr("EntryDate"))
            If dr.IsNull("EntryNode") Then
                mvarEntryNode = 0
            Else
                mvarEntryNode = CInt(dr("EntryNode"))
            End If
            If dr.IsNull("AuthoOpr") Then
                mvarAuthoOpr = 0
            Else
                mvarAuthoOpr = CInt(dr("AuthoOpr"))
            End If
            If dr.IsNull("AuthoNode") Then
                mvarAuthoNode = 0
            Else
                mvarAuthoNode = CInt(dr("AuthoNode"))
            End If
            mvarAuthoDate = GetDateFromDB(dr("AuthoDate"))
            If dr.IsNull("Status") Then
                mvarStatus = 0
            Else
                mvarStatus = CInt(dr("Status"))
            End If
            If dr.IsNull("Authorised") Then
                mvarAuthorised = 0
            Else
                mvarAuthorised = CInt(dr("Authorised"))
            End If
            mvarPaymentDate = GetDateFromDB(dr("PaymentDate"))
            If dr.IsNull("PaymentOpr") Then
                mvarPaymentOpr = 0
            Else
                mvarPaymentOpr = CInt(dr("PaymentOpr"))
            End If
            If dr.IsNull("PaymentNode") Then
                mvarPaymentNode = 0
            Else
                mvarPaymentNode = CInt(dr("PaymentNode"))
            End If
            mvarReceiveDate = GetDateFromDB(dr("ReceiveDate"))
            If dr.IsNull("ReceiveOpr") Then
                mvarReceiveOpr = 0
            Else
                mvarReceiveOpr = CInt(dr("ReceiveOpr"))
            End If
            If dr.IsNull("ReceiveNode") Then
                mvarReceiveNode = 0
            Else
                mvarReceiveNode = CInt(dr("ReceiveNode"))
            End If
            If dr.IsNull("PaymentBranchCode") Then
                mvarPaymentBranchCode = 0
            Else
                mvarPaymentBranchCode = CInt(dr("PaymentBranchCode"))
            End If
            If dr.IsNull("PaymentDailyAuto") Then
                mvarPaymentDailyAuto = 0
            Else
                mvarPaymentDailyAuto = CInt(dr("PaymentDailyAuto"))
            End If
            If dr.IsNull("PaymentScrollID") Then
                mvarPaymentScrollID = 0
            Else
                mvarPaymentScrollID = CInt(dr("PaymentScrollID"))
            End If
            If dr.IsNull("PaymentTDBatchID") Then
                mvarPaymentTDBatchID = 0
            Else
                mvarPaymentTDBatchID = CInt(dr("PaymentTDBatchID"))
            End If
            If dr.IsNull("ReceiveBranchCode") Then
                mvarReceiveBranchCode = 0
            Else
                mvarReceiveBranchCode = CInt(dr("ReceiveBranchCode"))
            End If
            If dr.IsNull("ReceiveDailyAuto") Then
                mvarReceiveDailyAuto = 0
            Else
                mvarReceiveDailyAuto = CInt(dr("ReceiveDailyAuto"))
            End If
            If dr.IsNull("ReceiveScrollID") Then
                mvarReceiveScrollID = 0
            Else
                mvarReceiveScrollID = CInt(dr("ReceiveScrollID"))
            End If
            If dr.IsNull("ReceiveTDBatchID") Then
                mvarReceiveTDBatchID = 0
            Else
                mvarReceiveTDBatchID = CInt(dr("ReceiveTDBatchID"))
            End If
            If dr.IsNull("IntDays") Then
                mvarIntDays = 0
            Else
                mvarIntDays = CInt(dr("IntDays"))
            End If
            If dr.IsNull("IntRate") Then
                ' Nothing assigned to a Decimal is 0, so a NULL IntRate reads as 0 and FillRs
                ' writes it back as NULL.
                mvarIntRate = Nothing
            Else
                mvarIntRate = CDec(dr("IntRate"))
            End If
            If dr.IsNull("IntAmount") Then
                mvarIntAmount = Nothing
            Else
                mvarIntAmount = CDec(dr("IntAmount"))
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

#End Region

#Region "Sub FillRs()"
    ''' <summary>
    ''' Writes the fields into row 0 of rsMain. With no table or no rows it does nothing, and the
    ''' data object then receives the table unchanged.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                Exit Sub
            End If

            FillRs(rsMain.Rows(0))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#End Region

#Region "Sub FillRs(dr as DataRow)"

    ''' <summary>
    ''' Overwrites the columns of an existing row in place, so the row must already be loaded or
    ''' created; the key column is left with whatever the row already holds.
    ''' </summary>
    Private Sub FillRs(ByVal dr As System.Data.DataRow)
        Try
            If IsNothing(dr) Then
                Exit Sub
            End If

            dr("BranchCode") = mvarBranchCode
            dr("CPCSAcNo") = mvarCPCSAcNo
            dr("BillNo") = mvarBillNo
            dr("BillAmount") = mvarBillAmount
            dr("BillDate") = GetDateForDB(mvarBillDate)
            ' SupplierCode, NoOfDays, EntryOpr, EntryNode, Status and Authorised are written as
            ' plain values, 0 included. The optional id fields from AuthoOpr onward turn 0 or less
            ' into NULL.
            dr("SupplierCode") = mvarSupplierCode
            dr("ChequeNo") = mvarChequeNo
            dr("ChequeDate") = GetDateForDB(mvarChequeDate)
            dr("NoOfDays") = mvarNoOfDays
            dr("MarginPer") = mvarMarginPer
            dr("MarginAmount") = mvarMarginAmount
            dr("PurchaseAmount") = mvarPurchaseAmount
            dr("DueDate") = GetDateForDB(mvarDueDate)
            dr("EntryOpr") = mvarEntryOpr
            dr("EntryDate") = GetDateForDB(mvarEntryDate)
            dr("EntryNode") = mvarEntryNode
            If mvarAuthoOpr <= 0 Then
                dr("AuthoOpr") = DBNull.Value
            Else
                dr("AuthoOpr") = mvarAuthoOpr
            End If
            ' For example, a PassEntry call with pAuthoNode 0 stores NULL in AuthoNode, and a
            ' later load reads it back as 0.
            If mvarAuthoNode <= 0 Then
                dr("AuthoNode") = DBNull.Value
            Else
                dr("AuthoNode") = mvarAuthoNode
            End If
            dr("AuthoDate") = GetDateForDB(mvarAuthoDate)
            dr("Status") = mvarStatus
            dr("Authorised") = mvarAuthorised
            dr("PaymentDate") = GetDateForDB(mvarPaymentDate)
            If mvarPaymentOpr <= 0 Then
                dr("PaymentOpr") = DBNull.Value
            Else
                dr("PaymentOpr") = mvarPaymentOpr
            End If
            If mvarPaymentNode <= 0 Then
                dr("PaymentNode") = DBNull.Value
            Else
                dr("PaymentNode") = mvarPaymentNode
            End If
            dr("ReceiveDate") = GetDateForDB(mvarReceiveDate)
            If mvarReceiveOpr <= 0 Then
                dr("ReceiveOpr") = DBNull.Value
            Else
                dr("ReceiveOpr") = mvarReceiveOpr
            End If
            If mvarReceiveNode <= 0 Then
                dr("ReceiveNode") = DBNull.Value
            Else
                dr("ReceiveNode") = mvarReceiveNode
            End If
            If mvarPaymentBranchCode <= 0 Then
                dr("PaymentBranchCode") = DBNull.Value
            Else
                dr("PaymentBranchCode") = mvarPaymentBranchCode
            End If
            If mvarPaymentDailyAuto <= 0 Then
                dr("PaymentDailyAuto") = DBNull.Value
            Else
                dr("PaymentDailyAuto") = mvarPaymentDailyAuto
            End If
            If mvarPaymentScrollID <= 0 Then
                dr("PaymentScrollID") = DBNull.Value
            Else
                dr("PaymentScrollID") = mvarPaymentScrollID
            End If
            If mvarPaymentTDBatchID <= 0 Then
                dr("PaymentTDBatchID") = DBNull.Value
            Else
                dr("PaymentTDBatchID") = mvarPaymentTDBatchID
            End If
            If mvarReceiveBranchCode <= 0 Then
                dr("ReceiveBranchCode") = DBNull.Value
            Else
                dr("ReceiveBranchCode") = mvarReceiveBranchCode
            End If
            If mvarReceiveDailyAuto <= 0 Then
                dr("ReceiveDailyAuto") = DBNull.Value
            Else
                dr("ReceiveDailyAuto") = mvarReceiveDailyAuto
            End If
            If mvarReceiveScrollID <= 0 Then
                dr("ReceiveScrollID") = DBNull.Value
            Else
                dr("ReceiveScrollID") = mvarReceiveScrollID
            End If
            If mvarReceiveTDBatchID <= 0 Then
                dr("ReceiveTDBatchID") = DBNull.Value
            Else
                dr("ReceiveTDBatchID") = mvarReceiveTDBatchID
            End If
            If mvarIntDays <= 0 Then
                dr("IntDays") = DBNull.Value
            Else
                dr("IntDays") = mvarIntDays
            End If
            ' IntRate and IntAmount are Decimal, but they follow the same rule: 0 or a negative
            ' value is stored as NULL.
            If mvarIntRate <= 0 Then
                dr("IntRate") = DBNull.Value
            Else
                dr("IntRate") = mvarIntRate
            End If
            If mvarIntAmount <= 0 Then
                dr("IntAmount") = DBNull.Value
            Else
                dr("IntAmount") = mvarIntAmount
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#End Region

#Region "Function GetRecord(ByVal pAutoNo as Long) As Boolean"

    ''' <summary>
    ''' Replaces rsMain with the data object's result and, when that result has a row, copies row 0
    ''' into the fields. When nothing matches, it sets ErrorStr to the Trn0551 message and returns
    ''' False without changing the fields, although rsMain now holds the empty or Nothing result.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Long) As Boolean

        GetRecord = False
        Try
            rsMain = objData.GetRecord(pAutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")

                Return False
            End If
            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

#End Region

#Region "Function InsertUpdateRecord(ByVal UpdateMode as DataUpdateEnum) as Boolean"

    ''' <summary>
    ''' Saves the fields through the data object. Update mode relies on rsMain from an earlier load
    ''' on this instance; if rsMain is Nothing, it becomes an empty table with no rows, FillRs
    ''' writes nothing, and that empty table is passed on.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Passes key 0 to refetch rsMain from the data object. When that fetch returns no
                ' rows, FillProperties is skipped, the property values the caller set are kept,
                ' and the row appended next becomes row 0, the one FillRs fills. The fetch also
                ' leaves the not-found message in ErrorStr.
                GetRecord(Nothing)
                rsMain.Rows.Add(rsMain.NewRow)
                ' A new bill starts with Status 0 and not authorised, whatever the caller set.
                mvarStatus = 0
                mvarAuthorised = 0
            End If

            FillRs()

            ' Returns whatever the data object reports for saving the table; no ErrorStr is set
            ' here when that result is False.
            Return objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

#End Region

#Region "Function GetUnAuthoEntryList(pBranchCode As Integer)"
    ''' <summary>
    ''' Passes the branch straight to the data object and returns its table as is; errors are
    ''' rethrown wrapped, not turned into a Nothing result.
    ''' </summary>
    Public Function GetUnAuthoEntryList(ByVal pBranchCode As Integer) As DataTable
        Dim dt As DataTable = Nothing

        Try
            dt = objData.GetUnAuthoEntryList(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoEntryList", gModuleName)
        End Try

        Return dt
    End Function
#End Region

#Region "Function PassEntry(pAutoNo As Long, pAuthoOpr As Long, pAuthoNode As Integer)"
    ''' <summary>
    ''' Authorises a bill. It reloads the bill, checks that the authoriser is not the entry operator
    ''' and that the bill is not already authorised, stamps the authoriser, node and current time,
    ''' and saves through InsertUpdateRecord in Update mode. Because of the reload, any unsaved
    ''' property values on this instance are replaced.
    ''' </summary>
    Public Function PassEntry(ByVal pAutoNo As Long, ByVal pAuthoOpr As Long, ByVal pAuthoNode As Integer) As Boolean
        PassEntry = False
        Try
            If GetRecord(pAutoNo) = False Then
                ErrorStr = "Record not found"

                Return False
            End If
            ' EntryOpr is Integer and pAuthoOpr is Long, so the comparison widens: an entry
            ' operator of 25 and a pAuthoOpr of 25 count as the same, and the pass is refused.
            If EntryOpr = pAuthoOpr Then
                ErrorStr = "Operator and supervisor can not be same"

                Return False
            End If
            If Authorised = 1 Then
                ErrorStr = "Record is already authorised"

                Return False
            End If

            Authorised = 1
            ' pAuthoOpr is narrowed to Integer when assigned. A value outside the Integer range
            ' throws OverflowException, which the Catch wraps.
            AuthoOpr = pAuthoOpr
            AuthoNode = pAuthoNode
            ' AuthoDate takes the local clock of the machine running this code.
            AuthoDate = System.DateTime.Now()
            PassEntry = InsertUpdateRecord(DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassEntry", gModuleName)
        End Try
    End Function
#End Region

#Region "Function RejectEntry(ByVal pAutoNo As Long, ByVal pAuthoOpr As Long, ByVal pAuthoNode As Integer) As Boolean"
    ''' <summary>
    ''' Rejects a bill by setting Status to 9 and also Authorised to 1, so the already-authorised
    ''' checks in both PassEntry and RejectEntry refuse it afterwards. Only the not-found and
    ''' already-authorised checks run here; the entry-operator comparison that PassEntry makes is
    ''' not made.
    ''' </summary>
    Public Function RejectEntry(ByVal pAutoNo As Long, ByVal pAuthoOpr As Long, ByVal pAuthoNode As Integer) As Boolean
        RejectEntry = False
        Try
            If GetRecord(pAutoNo) = False Then
                ErrorStr = "Record not found"

                Return False
            End If
            If Authorised = 1 Then
                ErrorStr = "Record is already authorised"

                Return False
            End If

            Status = 9
            Authorised = 1
            AuthoOpr = pAuthoOpr
            AuthoNode = pAuthoNode
            AuthoDate = System.DateTime.Now()
            RejectEntry = InsertUpdateRecord(DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectEntry", gModuleName)
        End Try
    End Function
#End Region

#Region "Function IsValidEntry() As Boolean"
    ''' <summary>
    ''' Checks a bill built up in the properties before it is saved. Each failed rule appends its
    ''' message to ErrorStr instead of stopping, so several messages can come back together. The
    ''' cheque check through bDailyTransactions runs only when all the basic rules passed.
    ''' </summary>
    Public Function IsValidEntry() As Boolean
        IsValidEntry = False
        Dim oCPCSAcs As bCPCSAccountsMapping
        Try
            ErrorStr = ""

            ' Comparing an Integer, Long or Decimal with Nothing tests for 0. BranchCode,
            ' CPCSAcNo, BillAmount, ChequeNo and NoOfDays therefore fail at 0, while a negative
            ' value passes.
            If Me.BranchCode = Nothing Then ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0578")
            If Me.CPCSAcNo = Nothing Then
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0627")
            Else
                oCPCSAcs = New bCPCSAccountsMapping
                ' The account must exist in bCPCSAccountsMapping; the lookup instance is discarded
                ' straight after.
                If oCPCSAcs.GetRecord(Me.CPCSAcNo) = False Then ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0628")
                oCPCSAcs = Nothing
            End If
            ' This catches Nothing, empty and whitespace-only bill numbers, such as three spaces.
            If String.IsNullOrEmpty(Me.BillNo) OrElse Me.BillNo.Trim.Length = 0 Then ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0634")
            If IsDateNull(Me.BillDate) Then ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0635")
            If Me.BillAmount = Nothing Then ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0629")
            If Me.ChequeNo = Nothing Then ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0630")
            If IsDateNull(Me.ChequeDate) Then ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0631")
            If Me.NoOfDays = Nothing Then
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0632")
            End If

            If ErrorStr.Trim.Length = 0 Then IsValidEntry = True

            If IsValidEntry Then
                Dim dt As New bDailyTransactions
                With dt
                    .AcNo = Me.CPCSAcNo
                    ' AcType is taken from characters 5 to 7 of the account number's digits: for
                    ' 1234567890 that is "567", giving 567. An account number shorter than five
                    ' digits gives an empty string, and converting that to Short throws.
                    .AcType = CType(Mid(CStr(Me.CPCSAcNo), 5, 3), Short)
                    .ChequeNumber = Me.ChequeNo
                    .ChequeDate = Me.ChequeDate
                    .Amount = Me.BillAmount
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.PartTrn
                    .VoucherTakenFrom = ModuleTypesEnum.GLTransactions
                    .VoucherType = VoucherTypesEnum.Voucher
                    ' EntryDate is passed as the transaction date for cheque validation.
                    .TrnDate = Me.EntryDate
                    .TrnType = 1
                    .TrnProcessType = TransProcessEnum.TransferCredit
                    .ModuleCode = 0
                End With
                ' A failed cheque check appends the message from bDailyTransactions and turns the
                ' result back to False.
                If dt.ValidateChequeNumber = False Then
                    ErrorStr += dt.ErrorStr
                    IsValidEntry = False
                End If
                dt = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidEntry", gModuleName)
        Finally
            oCPCSAcs = Nothing
        End Try
    End Function
#End Region

#Region "Function GetBillsForPayment(ByVal CPCSAcNo As Long) As DataTable"
    ''' <summary>
    ''' Returns the data object's table as is. The parameter shadows the CPCSAcNo property, so the
    ''' argument is used, not the loaded bill's account.
    ''' </summary>
    Public Function GetBillsForPayment(CPCSAcNo As Long) As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = objData.GetBillsForPayment(CPCSAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBillsForPayment", gModuleName)
        End Try
        Return dt
    End Function
#End Region
#Region "Public Function GetBillsForReceive(CPCSAcNo As Long) As DataTable"
''' <summary>
''' The same pass-through as GetBillsForPayment, for bills to be received; here too the argument
''' shadows the property of the same name.
''' </summary>
Public Function GetBillsForReceive(CPCSAcNo As Long) As DataTable
    Dim dt As DataTable = Nothing
    Try
        dt = objData.GetBillsForReceive(CPCSAcNo)
    Catch ex As Exception
        Throw LANVOVEXError(ex, "GetBillsForReceive", gModuleName)
    End Try
    Return dt
End Function
#End Region
#Region "Public Function GetIntDaysRateAmount() As Boolean"
''' <summary>
''' Computes interest on a paid bill from its payment date to ReceiveDate, using slab rates looked
''' up by the type and currency of the bill's account. A separate bCPCSBills instance loads the
''' bill, so this object's fields, rsMain and ErrorStr are left alone, and results and messages come
''' back only through the ByRef parameters. The ReceiveDate parameter shadows the property of the
''' same name.
''' </summary>
Public Function GetIntDaysRateAmount(ByVal CPCSAuto As Integer, ByVal ReceiveDate As Object, ByRef outIntDays As Decimal, ByRef outIntRate As Decimal, ByRef outIntAmount As Decimal, ByRef outError As String) As Boolean
    GetIntDaysRateAmount = False
    Dim oBill As bCPCSBills
    Dim oAccs As bAccounts
    Dim oCPCSPara As bCPCSParameters
    Try
        oBill = New bCPCSBills

        ' CPCSAuto widens to Long for the lookup. The bill must have Status 1 and a PaymentDate
        ' set before interest can be worked out.
        If oBill.GetRecord(CPCSAuto) = False Then outError = "Record not found" : Return False
        If oBill.Status <> 1 OrElse IsDateNull(oBill.PaymentDate) Then outError = "Bill payment not done yet" : Return False

        oAccs = New bAccounts
        ' Loads the bill's account so that its AcType and CurrencyCode can select the parameter
        ' row.
        oAccs.GetRecord(oBill.CPCSAcNo, Nothing, 0, 0.0F, True, True)

        oCPCSPara = New bCPCSParameters
        If oCPCSPara.GetRecord(oAccs.AcType, oAccs.CurrencyCode) = False Then outError = "CPCS Parameters not set" : Return False

        ' The day count is the absolute difference in days, so a ReceiveDate 45 days before
        ' PaymentDate gives 45, the same as one 45 days after.
        outIntDays = CDec(Math.Abs(DateDiff(DateInterval.Day, CDate(oBill.PaymentDate), CDate(ReceiveDate))))
        ' Zero days returns True at once and leaves outIntRate and outIntAmount as the caller
        ' passed them.
        If outIntDays = Nothing Then
            Return True ' No need to calculate interest if the no of days is zero
        End If

        ' The slab limits are upper bounds checked in order, and a slab whose day limit is 0 is
        ' skipped. With Days1 30, Days2 60, Days3 90 and Days4 180, 45 days gets Rate2 and 200
        ' days gets Rate5 when Days5 is above 0. Days5 acts only as an on switch, not as a limit.
        If oCPCSPara.Days1 > 0 AndAlso outIntDays <= CDec(oCPCSPara.Days1) Then
            outIntRate = oCPCSPara.Rate1
        ElseIf oCPCSPara.Days1 > 0 AndAlso oCPCSPara.Days2 > 0 AndAlso (outIntDays > CDec(oCPCSPara.Days1) AndAlso outIntDays <= CDec(oCPCSPara.Days2)) Then
            outIntRate = oCPCSPara.Rate2
        ElseIf oCPCSPara.Days2 > 0 AndAlso oCPCSPara.Days3 > 0 AndAlso (outIntDays > CDec(oCPCSPara.Days2) AndAlso outIntDays <= CDec(oCPCSPara.Days3)) Then
            outIntRate = oCPCSPara.Rate3
        ElseIf oCPCSPara.Days3 > 0 AndAlso oCPCSPara.Days4 > 0 AndAlso (outIntDays > CDec(oCPCSPara.Days3) AndAlso outIntDays <= CDec(oCPCSPara.Days4)) Then
            outIntRate = oCPCSPara.Rate4
        ElseIf oCPCSPara.Days5 > 0 AndAlso (outIntDays > CDec(oCPCSPara.Days4)) Then
            outIntRate = oCPCSPara.Rate5
        End If
        ' A rate of zero is reported as missing parameters.
        If outIntRate = Nothing Then outError = "CPCS Parameters not set" : Return False

        ' Simple interest at an annual percentage over a 365-day year: 100000 at 12 for 45 days is
        ' 100000*12*45/36500 = 1479.45, which rounds to 1479. Math.Round on a Decimal rounds
        ' halves to even, so 2.5 becomes 2.
        outIntAmount = (oBill.PurchaseAmount * outIntRate * outIntDays / 36500)
        outIntAmount = Math.Round(outIntAmount, 0)

        Return True
    Catch ex As Exception
        Throw LANVOVEXError(ex, "GetIntDaysRateAmount", gModuleName)
    Finally
        oCPCSPara = Nothing
        oBill = Nothing
        oAccs = Nothing
    End Try
End Function
#End Region

#Region "Public Function GetRecordForPayment(ByVal CPCSAcNo As Long, ByVal ChequeNo As Integer) As Boolean"

    ''' <summary>
    ''' Loads by account and cheque number instead of AutoNo, with the same effects on rsMain,
    ''' ErrorStr and the fields as GetRecord. If several rows match, only the first fills the
    ''' properties, and a following InsertUpdateRecord saves into that first row.
    ''' </summary>
    Public Function GetRecordForPayment(ByVal CPCSAcNo As Long, ByVal ChequeNo As Integer) As Boolean

        GetRecordForPayment = False
        Try
            rsMain = objData.GetRecordForPayment(CPCSAcNo, ChequeNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")

                Return False
            End If
            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForPayment", gModuleName)
        End Try
    End Function

#End Region

End Class
