' Tracks one safe-custody receipt for a customer account through entry, supervisor authorisation,
' delivery and delivery authorisation. The working copy of the receipt is the first row of rsMain,
' which sits between the public properties and the dSafeCustody data layer. Loading runs GetRecord
' into FillProperties, and saving runs IsValid, then FillRs, then the data layer. Pass and
' PassDelivery refuse approval by the person who recorded the step, and Pass then posts the
' custody charge as two daily transactions, one against the customer account and one against a
' profit-and-loss account. Business errors build up in ErrorStr from message codes, while
' exceptions are wrapped with the method and module name and rethrown.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bSafeCustody
    Inherits BusinessCommon
	
    Private mvarBranchCode As Integer
    Private mvarReceiptNo As Integer
    ''' <summary>
    ''' Held as Object so it can carry DBNull.Value when the stored date is null; FillRs writes it
    ''' back unchanged.
    ''' </summary>
    Private mvarReceiptDate As Object
    Private mvarAcNo As Double
    Private mvarContentType As Short
    Private mvarContentQty As Short
    Private mvarContentDescr As String
    Private mvarChargesPattern As String
    Private mvarChargesSubPattern As Short
    Private mvarCharges As Decimal
    Private mvarRemarks As String
    Private mvarSupervisor1 As Integer
    Private mvarSupervisor2 As Integer
    Private mvarAuthorised As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarDelivered As Short
    ''' <summary>
    ''' Object for the same reason as ReceiptDate: an undelivered receipt loads this as
    ''' DBNull.Value.
    ''' </summary>
    Private mvarDeliveryDate As Object
    Private mvarDeliveredQty As Short
    Private mvarDeliveryRemarks As String
    Private mvarDelAuthorised As Short
    Private mvarDelSupervisor1 As Integer
    Private mvarDelSupervisor2 As Integer
    Private mvarDelOperator As Integer
    Private mvarDelSupervisor As Integer
    Private mvarDeliveredTo As String
    ''' <summary>
    ''' AccountName, AcTypeAlpha and AcCurrency are display values looked up from the account by
    ''' GetRecord and IsValidAccount; FillRs never writes them to the row.
    ''' </summary>
    Public AccountName As String
    Public AcTypeAlpha As String
    Public AcCurrency As String
    ''' <summary>
    ''' Messages are separated by "|". IsValid and GetCustodyCharges append to it, but
    ''' IsValidAccount, Pass, Reject and the return check assign it outright, so earlier text can be
    ''' replaced.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Receives the voucher messages built by genCustodyChages when Pass posts charges.
    ''' </summary>
    Public NotifyMsg As String
    ''' <summary>
    ''' Charge description set by GetRecord through GetChargesDescr, for example "A - B" when the
    ''' master description is A and the sub-pattern description is B.
    ''' </summary>
    Public PatternDesc As String
    Private mvarServiceTaxVoucherInfo As String
    ''' <summary>
    ''' Saved next to Charges, and both amounts are handed to AddRecToIncomeLekage when the charge
    ''' is posted.
    ''' </summary>
    Private mvarSysCalcCharges As Decimal
	
    ''' <summary>
    ''' Module name passed to LANVOVEXError so wrapped exceptions show which class raised them.
    ''' </summary>
    Const g_modName As String = "iCBSProc.bSafeCustody"
    ''' <summary>
    ''' Holds the receipt row that the save and load steps work on; only row 0 is ever read or
    ''' written. GetRecord and GetRecordforDelivery replace the whole table.
    ''' </summary>
    Dim rsMain As New DataTable

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property ReceiptNo() As Integer
        Get
            ReceiptNo = mvarReceiptNo
        End Get
        Set(ByVal value As Integer)
            mvarReceiptNo = value
        End Set
    End Property

    Public Property ReceiptDate() As Object
        Get
            ReceiptDate = mvarReceiptDate
        End Get
        Set(ByVal value As Object)
            mvarReceiptDate = value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property

    Public Property ContentType() As Short
        Get
            ContentType = mvarContentType
        End Get
        Set(ByVal value As Short)
            mvarContentType = value
        End Set
    End Property
    Public Property ContentQty() As Short
        Get
            ContentQty = mvarContentQty
        End Get
        Set(ByVal value As Short)
            mvarContentQty = value
        End Set
    End Property

    Public Property ContentDescr() As String
        Get
            ContentDescr = mvarContentDescr
        End Get
        Set(ByVal value As String)
            mvarContentDescr = value
        End Set
    End Property

    Public Property ChargesPattern() As String
        Get
            ChargesPattern = mvarChargesPattern
        End Get
        Set(ByVal value As String)
            mvarChargesPattern = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the Short field as text; the setter depends on the implicit string-to-Short
    ''' conversion allowed by Option Strict Off.
    ''' </summary>
    Public Property ChargesSubPattern() As String
        Get
            ChargesSubPattern = CStr(mvarChargesSubPattern)
        End Get
        Set(ByVal value As String)
            mvarChargesSubPattern = value
        End Set
    End Property
    Public Property Charges() As Decimal
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal value As Decimal)
            mvarCharges = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property
    Public Property Supervisor1() As Integer
        Get
            Supervisor1 = mvarSupervisor1
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor1 = value
        End Set
    End Property

    Public Property Supervisor2() As Integer
        Get
            Supervisor2 = mvarSupervisor2
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor2 = value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property Delivered() As Short
        Get
            Delivered = mvarDelivered
        End Get
        Set(ByVal value As Short)
            mvarDelivered = value
        End Set
    End Property

    Public Property DeliveryDate() As Object
        Get
            DeliveryDate = mvarDeliveryDate
        End Get
        Set(ByVal value As Object)
            mvarDeliveryDate = value
        End Set
    End Property

    Public Property DeliveredQty() As Short
        Get
            DeliveredQty = mvarDeliveredQty
        End Get
        Set(ByVal value As Short)
            mvarDeliveredQty = value
        End Set
    End Property
    Public Property DeliveryRemarks() As String
        Get
            DeliveryRemarks = mvarDeliveryRemarks
        End Get
        Set(ByVal value As String)
            mvarDeliveryRemarks = value
        End Set
    End Property

    Public Property DelAuthorised() As Short
        Get
            DelAuthorised = mvarDelAuthorised
        End Get
        Set(ByVal value As Short)
            mvarDelAuthorised = value
        End Set
    End Property

    Public Property DelSupervisor1() As Integer
        Get
            DelSupervisor1 = mvarDelSupervisor1
        End Get
        Set(ByVal value As Integer)
            mvarDelSupervisor1 = value
        End Set
    End Property


    Public Property DelSupervisor2() As Integer
        Get
            DelSupervisor2 = mvarDelSupervisor2
        End Get
        Set(ByVal value As Integer)
            mvarDelSupervisor2 = value
        End Set
    End Property
    Public Property DelOperator() As Integer
        Get
            DelOperator = mvarDelOperator
        End Get
        Set(ByVal value As Integer)
            mvarDelOperator = value
        End Set
    End Property
    Public Property DelSupervisor() As Integer
        Get
            DelSupervisor = mvarDelSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarDelSupervisor = value
        End Set
    End Property

    Public Property DeliveredTo() As String
        Get
            DeliveredTo = mvarDeliveredTo
        End Get
        Set(ByVal value As String)
            mvarDeliveredTo = value
        End Set
    End Property
    Public Property ServiceTaxVoucherInfo() As String
        Get
            ServiceTaxVoucherInfo = mvarServiceTaxVoucherInfo
        End Get
        Set(ByVal value As String)
            mvarServiceTaxVoucherInfo = value
        End Set
    End Property
    Public Property SysCalcCharges() As Decimal
        Get
            SysCalcCharges = mvarSysCalcCharges
        End Get
        Set(ByVal value As Decimal)
            mvarSysCalcCharges = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, replacing each database null with 0, an empty
    ''' string or DBNull.Value. Each value reaches its typed property through an implicit conversion
    ''' under Option Strict Off.
    ''' </summary>
    Private Sub FillProperties()
        Dim Row As DataRow

        ' With no row, every property keeps its previous value rather than being reset.
        If rsMain.Rows.Count <= 0 Then Exit Sub

        Row = rsMain.Rows.Item(0)

        ' IIf evaluates both arguments, so each column is read even when it is null; a missing
        ' column raises an exception here.
        Me.BranchCode = IIf(IsDBNull(Row("BranchCode")), 0, Row("BranchCode"))
        Me.ReceiptNo = IIf(IsDBNull(Row("ReceiptNo")), 0, Row("ReceiptNo"))
        Me.ReceiptDate = IIf(IsDBNull(Row("ReceiptDate")), DBNull.Value, Row("ReceiptDate"))
        Me.AcNo = IIf(IsDBNull(Row("Acno")), 0, Row("Acno"))
        Me.ContentType = IIf(IsDBNull(Row("ContentType")), 0, Row("ContentType"))
        Me.ContentQty = IIf(IsDBNull(Row("ContentQty")), 0, Row("ContentQty"))
        Me.ContentDescr = IIf(IsDBNull(Row("ContentDescr")), "", Row("ContentDescr"))
        Me.ChargesPattern = IIf(IsDBNull(Row("ChargesPattern")), "", Row("ChargesPattern"))
        Me.ChargesSubPattern = IIf(IsDBNull(Row("ChargesSubPattern")), "", Row("ChargesSubPattern"))
        Me.Charges = IIf(IsDBNull(Row("Charges")), 0, Row("Charges"))
        Me.Remarks = IIf(IsDBNull(Row("Remarks")), "", Row("Remarks"))
        Me.Supervisor1 = IIf(IsDBNull(Row("Supervisor1")), 0, Row("Supervisor1"))
        Me.Supervisor2 = IIf(IsDBNull(Row("Supervisor2")), 0, Row("Supervisor2"))
        Me.Authorised = IIf(IsDBNull(Row("Authorised")), 0, Row("Authorised"))
        Me.Operator1 = IIf(IsDBNull(Row("Operator")), 0, Row("Operator"))
        Me.Supervisor = IIf(IsDBNull(Row("Supervisor")), 0, Row("Supervisor"))
        Me.Delivered = IIf(IsDBNull(Row("Delivered")), 0, Row("Delivered"))
        Me.DeliveryDate = IIf(IsDBNull(Row("DeliveryDate")), DBNull.Value, Row("DeliveryDate"))
        Me.DeliveredQty = IIf(IsDBNull(Row("DeliveredQty")), 0, Row("DeliveredQty"))
        Me.DeliveryRemarks = IIf(IsDBNull(Row("DeliveryRemarks")), "", Row("DeliveryRemarks"))
        Me.DelAuthorised = IIf(IsDBNull(Row("DelAuthorised")), 0, Row("DelAuthorised"))
        Me.DelSupervisor1 = IIf(IsDBNull(Row("DelSupervisor1")), 0, Row("DelSupervisor1"))
        Me.DelSupervisor2 = IIf(IsDBNull(Row("DelSupervisor2")), 0, Row("DelSupervisor2"))
        Me.DelOperator = IIf(IsDBNull(Row("DelOperator")), 0, Row("DelOperator"))
        Me.DelSupervisor = IIf(IsDBNull(Row("DelSupervisor")), 0, Row("DelSupervisor"))
        Me.DeliveredTo = IIf(IsDBNull(Row("DeliveredTo")), "", Row("DeliveredTo"))
        Me.ServiceTaxVoucherInfo = IIf(IsDBNull(Row("ServiceTaxVoucherInfo")), "", Row("ServiceTaxVoucherInfo"))
        Me.SysCalcCharges = IIf(IsDBNull(Row("SysCalcCharges")), 0, Row("SysCalcCharges"))
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: zeros and empty strings become DBNull.Value, so a Charges of 0 is
    ''' stored as null and reads back as 0 on the next load.
    ''' </summary>
    Private Sub FillRs()
        Dim Row As DataRow
        'This procedure fill the current object property to Recordset.
        If rsMain.Rows.Count <= 0 Then Exit Sub

        Row = rsMain.Rows.Item(0)

        Row("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
        ' ReceiptNo, Authorised, Delivered, DeliveredQty and DelAuthorised are written even when
        ' zero, because 0 is a real state for these flags and counts.
        Row("ReceiptNo") = Me.ReceiptNo
        Row("ReceiptDate") = Me.ReceiptDate
        Row("Acno") = IIf(Me.AcNo = 0, DBNull.Value, Me.AcNo)
        Row("ContentType") = IIf(Me.ContentType = 0, DBNull.Value, Me.ContentType)
        Row("ContentQty") = IIf(Me.ContentQty = 0, DBNull.Value, Me.ContentQty)
        Row("ContentDescr") = IIf(Me.ContentDescr = "", DBNull.Value, Me.ContentDescr)
        Row("ChargesPattern") = IIf(Me.ChargesPattern = "", DBNull.Value, Me.ChargesPattern)
        Row("ChargesSubPattern") = IIf(Me.ChargesSubPattern = "", DBNull.Value, Me.ChargesSubPattern)
        Row("Charges") = IIf(Me.Charges = 0, DBNull.Value, Me.Charges)
        Row("Remarks") = IIf(Me.Remarks = "", DBNull.Value, Me.Remarks)
        Row("Supervisor1") = IIf(Me.Supervisor1 = 0, DBNull.Value, Me.Supervisor1)
        Row("Supervisor2") = IIf(Me.Supervisor2 = 0, DBNull.Value, Me.Supervisor2)
        Row("Authorised") = Me.Authorised
        Row("Operator") = IIf(Me.Operator1 = 0, DBNull.Value, Me.Operator1)
        Row("Supervisor") = IIf(Me.Supervisor = 0, DBNull.Value, Me.Supervisor)
        Row("Delivered") = Me.Delivered
        ' IsNothing is false for DBNull.Value, so a null date loaded by FillProperties passes
        ' straight through and is still stored as null.
        Row("DeliveryDate") = IIf(IsNothing(Me.DeliveryDate), DBNull.Value, Me.DeliveryDate)
        Row("DeliveredQty") = Me.DeliveredQty
        Row("DeliveryRemarks") = IIf(Me.DeliveryRemarks = "", DBNull.Value, Me.DeliveryRemarks)
        Row("DelAuthorised") = Me.DelAuthorised
        Row("DelSupervisor1") = IIf(Me.DelSupervisor1 = 0, DBNull.Value, Me.DelSupervisor1)
        Row("DelSupervisor2") = IIf(Me.DelSupervisor2 = 0, DBNull.Value, Me.DelSupervisor2)
        Row("DelOperator") = IIf(Me.DelOperator = 0, DBNull.Value, Me.DelOperator)
        Row("DelSupervisor") = IIf(Me.DelSupervisor = 0, DBNull.Value, Me.DelSupervisor)
        Row("DeliveredTo") = IIf(Me.DeliveredTo = "", DBNull.Value, Me.DeliveredTo)
        Row("ServiceTaxVoucherInfo") = IIf(String.IsNullOrEmpty(Me.ServiceTaxVoucherInfo), DBNull.Value, Me.ServiceTaxVoucherInfo)
        Row("SysCalcCharges") = IIf(Me.SysCalcCharges = 0, DBNull.Value, Me.SysCalcCharges)
    End Sub

    ''' <summary>
    ''' Loads the receipt into rsMain and the properties, then fills the account display fields and
    ''' PatternDesc. It returns False, the default, when no row matches. The properties are not
    ''' cleared in that case.
    ''' </summary>
    Public Function GetRecord(ByVal pBrCode As Integer, ByVal pReceiptNo As Short) As Boolean
        Dim objAccount As bAccounts
        Dim lobjGen As New Solroza.Banking.CBS.CBSData.dSafeCustody
        Try
            rsMain = lobjGen.GetRecord(pBrCode, pReceiptNo)
            If rsMain.Rows.Count > 0 Then
                objAccount = New bAccounts()
                FillProperties()
                GetRecord = True
                ' Account lookup uses mvarAcNo, which FillProperties has just set from the loaded
                ' row.
                objAccount.GetAcAlpha_Name_Currency(mvarAcNo, AcTypeAlpha, AccountName, AcCurrency)
                PatternDesc = Me.GetChargesDescr(Me.ChargesPattern)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Validates the current properties, writes them into row 0 and hands the table to the data
    ''' layer. The result is the data layer's answer, or False when validation fails.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lobjGen As New CBSData.dSafeCustody
        Dim lblnExist As Boolean
        Try
            InsertUpdateRecord = False
            ' Validation failures leave their reasons in ErrorStr and nothing is written.
            If IsValid() = False Then Exit Function

            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The lookup for branch 0 and receipt 0 replaces rsMain with the stored table
                ' layout, so NewRow gets the right columns before the properties are copied in.
                GetRecord(0, 0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' On update this writes into the row loaded by the last GetRecord, so an update must
            ' follow a load of the same receipt.
            Call FillRs()
            lblnExist = lobjGen.InsertUpdateRecord(rsMain)
            lobjGen = Nothing
            ' Reloading after a successful save makes any values the data layer left on the row
            ' visible through the properties.
            If lblnExist = True Then Call FillProperties()
            InsertUpdateRecord = lblnExist
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks the account first and then applies either the delivery rules or the entry rules,
    ''' chosen by Delivered. Most failures return at once, but a bad account and a zero ContentQty
    ''' let later checks run and add more messages.
    ''' </summary>
    Public Function IsValid() As Boolean

        Try

            IsValid = True
            ' Without an account number no further check runs, since the account lookup needs it.
            If Me.AcNo = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0767") & "|"
                IsValid = False
                Exit Function
            ElseIf IsValidAccount() = False Then
                IsValid = False
            End If
            ' Delivered = 1 switches to the delivery checks; any other value, including 0 after
            ' RejectDelivery, uses the entry checks.
            If Me.Delivered = 1 Then
                ' Unset supervisors are both 0 and count as equal, so both delivery supervisors
                ' must be filled and different.
                If (Me.DelSupervisor1 = Me.DelSupervisor2) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1319") & "|"
                    IsValid = False
                    Exit Function
                ElseIf Me.DeliveredQty > Me.ContentQty Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1320") & "|"
                    IsValid = False
                    Exit Function
                End If
            Else
                If Me.ContentQty = 0 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1321") & "|"
                End If
                ' Same two-person rule as for delivery: Supervisor1 and Supervisor2 must differ,
                ' so two zeros fail.
                If (Me.Supervisor1 = Me.Supervisor2) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1319") & "|"
                    Exit Function
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pending entry authorisations for a branch; pSpr is passed through unchanged, defaulting to
    ''' 0.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim lobjGen As New Solroza.Banking.CBS.CBSData.dSafeCustody
        Try
            Return lobjGen.GetUnAuthorisedList(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delivery-side counterpart of GetUnAuthorisedList, passing pSpr through the same way.
    ''' </summary>
    Public Function GetDelUnAuthorisedList(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim lobjGen As New Solroza.Banking.CBS.CBSData.dSafeCustody
        Try
            Return lobjGen.GetDelUnAuthorisedList(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDelUnAuthorisedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises a recorded receipt and then posts its charge. It returns False on every refusal
    ''' path and otherwise returns the result of genCustodyChages. pReceiptNo is narrowed implicitly
    ''' to Short by GetRecord, so it must fit the Short range or an overflow exception is rethrown.
    ''' </summary>
    Public Function Pass(ByVal pBrCode As Integer, ByVal pReceiptNo As Double, ByVal pSupervisor As Integer, ByVal pNodeId As Integer) As Boolean
        Try
            If Me.GetRecord(pBrCode, pReceiptNo) Then
                ' The supervisor approving must not be the operator who entered the receipt.
                If Me.Operator1 = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0397")
                    Exit Function
                ElseIf Me.IsValid Then
                    Me.Supervisor = pSupervisor
                    Me.Authorised = 1
                    If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                        ' NotifyMsg is passed by reference, so the voucher messages land in this
                        ' object's own field.
                        Return genCustodyChages(pNodeId, NotifyMsg)
                    Else
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0038") & "|"
                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Removes a receipt straight through the data layer without touching this object's properties.
    ''' Once a row is found it returns True whatever the data layer reports.
    ''' </summary>
    Public Function Reject(ByVal pBrCode As Integer, ByVal pReceiptNo As Double, ByVal pSupervisor As Integer) As Boolean
        Dim lRstSharePass As New DataTable
        Dim lObjSharePass As Solroza.Banking.CBS.CBSData.dSafeCustody
        Try
            lObjSharePass = New Solroza.Banking.CBS.CBSData.dSafeCustody
            lRstSharePass = lObjSharePass.GetRecord(pBrCode, pReceiptNo)
            If lRstSharePass.Rows.Count > 0 Then
                ' Delete marks the row as deleted, so the data layer's save sees a removal rather
                ' than a change.
                lRstSharePass.Rows(0).Delete()
                lObjSharePass.InsertUpdateRecord(lRstSharePass)
                Return True
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delivery authorisation: same separation check as Pass, but it checks against DelOperator and
    ''' only sets the delivery supervisor and flag. No charge is posted.
    ''' </summary>
    Public Function PassDelivery(ByVal pBrCode As Integer, ByVal pReceiptNo As Double, ByVal pSupervisor As Integer) As Boolean
        Try
            If Me.GetRecord(pBrCode, pReceiptNo) Then
                If Me.DelOperator = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0397")
                    Exit Function
                ElseIf Me.IsValid Then
                    Me.DelSupervisor = pSupervisor
                    Me.DelAuthorised = 1
                    If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                        Return True
                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassDelivery", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Undoes a recorded delivery by setting Delivered back to 0 and saving. The save then runs the
    ''' entry checks in IsValid, so the receipt must still meet them.
    ''' </summary>
    Public Function RejectDelivery(ByVal pBrCode As Integer, ByVal pReceiptNo As Double, ByVal pSupervisor As Integer) As Boolean
        Try
            Dim lblnRtn As Boolean = False
            If Me.GetRecord(pBrCode, pReceiptNo) Then
                Me.Delivered = 0
                lblnRtn = Me.InsertUpdateRecord(DataUpdateEnum.Update)
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
            End If
            Return lblnRtn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectDelivery", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Branch list of receipts offered for delivery, returned as the data layer gives it.
    ''' </summary>
    Public Function GetListForDelivery(ByVal pBranchId As Integer) As DataTable
        Try
            Dim lobjSfCust As New CBSData.dSafeCustody
            Dim lrsMain As New DataTable
            lrsMain = lobjSfCust.GetListForDelivery(pBranchId)
            Return lrsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDelivery", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the receipt the same way as GetRecord but skips the account and charge description
    ''' lookups, so AccountName, AcTypeAlpha, AcCurrency and PatternDesc keep whatever they held
    ''' before.
    ''' </summary>
    Public Function GetRecordforDelivery(ByVal pBrCode As Integer, ByVal pReceiptNo As Short) As Boolean
        Dim lobjGen = New CBSData.dSafeCustody
        Try
            rsMain = lobjGen.GetRecordforDelivery(pBrCode, pReceiptNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordforDelivery = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordforDelivery", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the account, copies its type code, name and currency into the display fields, and
    ''' accepts it only if the account's own check passes and its base type is Locker or Assets.
    ''' </summary>
    Private Function IsValidAccount() As Boolean
        Dim objAccount As New bAccounts
        Try
            IsValidAccount = True
            If objAccount.GetRecord(Me.AcNo) = True Then
                Me.AcTypeAlpha = objAccount.AccountType.AlphaCode
                Me.AccountName = objAccount.Name
                Me.AcCurrency = objAccount.CurrencyCode
                If objAccount.IsValidAccount = False Then
                    IsValidAccount = False
                    ' The account's own message replaces ErrorStr; a base-type failure below then
                    ' replaces it again.
                    ErrorStr = objAccount.ErrorStr & "|"
                End If
                ' The empty Then branch is the accepted case; every other base type fails.
                If objAccount.BaseType = BaseTypeEnum.Locker Or objAccount.BaseType = BaseTypeEnum.Assets Then

                Else
                    IsValidAccount = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1322") & "|"
                End If
            Else
                IsValidAccount = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0171") & "|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Works out the safe-custody charge for a quantity on the branch's working date. The charge
    ''' calculator first reports which kind of rule applies and then the matching routine is called.
    ''' The result is 0 for the system-only rule kinds and for an error, and an error also adds the
    ''' calculator's message to ErrorStr.
    ''' </summary>
    Private Function GetCustodyCharges(ByVal dblAcNo As Double, ByVal lgBranchId As Integer, _
                                            ByVal pstrChgPattern As String, ByVal pstrChgSubPattern As String, ByVal intQty As Short) As Decimal
        Dim dblVATPer As Double
        Dim decChg As Decimal
        Dim strSubPattern As String
        Dim lngChgID As Integer
        Dim leFunctionType As EnumClass.ChgCalFunction
        Dim lDtmTrnDt As Object
        Dim lobjCharge As New bChargeCalc
        Try
            lDtmTrnDt = FetchWorkingDate(lgBranchId)
            strSubPattern = pstrChgSubPattern
            lngChgID = EnumCharges.ChargesEnum.chgSafeCustody
            leFunctionType = lobjCharge.GetFunctionType(dblAcNo, EnumCharges.ChargesEnum.chgSafeCustody, lgBranchId, pstrChgPattern, pstrChgSubPattern, dblVATPer)
            Select Case leFunctionType
                Case EnumClass.ChgCalFunction.TransactionCharge
                    ' The quantity is passed in both amount positions for the transaction-based
                    ' rule.
                    decChg = lobjCharge.TrnChgForAmtnBT(dblAcNo, lgBranchId, strSubPattern, lngChgID, intQty, intQty, lDtmTrnDt, dblVATPer)
                Case EnumClass.ChgCalFunction.AccountTypeCharge
                    decChg = lobjCharge.TrnChgForAmtTypeOnly(dblAcNo, lgBranchId, strSubPattern, lngChgID, intQty, lDtmTrnDt, dblVATPer)
                Case EnumClass.ChgCalFunction.BaseTypeCharge
                    decChg = lobjCharge.TrnChgForBaseTypeOnly(dblAcNo, lgBranchId, strSubPattern, lngChgID, intQty, lDtmTrnDt, dblVATPer)
                ' These three system-only rule kinds have no body, so decChg stays at 0.
                Case EnumClass.ChgCalFunction.enuSysChgOnlyFlatFormula
                Case EnumClass.ChgCalFunction.enuSysChgOnlySTRuleFormula
                Case EnumClass.ChgCalFunction.enuSysChgOnlyVarRules
                Case EnumClass.ChgCalFunction.GetError
                    ErrorStr &= lobjCharge.ErrorStr
            End Select

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustodyCharges", g_modName)
        End Try
        Return decChg
    End Function

    ''' <summary>
    ''' Posts the custody charge as two transactions through one bDailyTransactions object: first
    ''' against the customer account, then against the profit-and-loss account for the safe-custody
    ''' charge. It returns True whenever no exception occurs, including when no profit-and-loss
    ''' account is set or an insert returns False.
    ''' </summary>
    Private Function genCustodyChages(ByVal vNodeId As Integer, ByRef sRtnMsg As String) As Boolean
        Dim lblnPosted As Boolean
        Dim objbChgGradeBrh As New bBrGradeAcTypeCharges
        Dim objbDailyTrn As New bDailyTransactions
        Dim lPlAc As Double
        Dim ldtmWorkingDate As Object
        Try
            ' A result of 0 means no profit-and-loss account is set up, and then nothing is
            ' posted.
            lPlAc = objbChgGradeBrh.GetPlAcForAcNoandChargeNo(AcNo, EnumCharges.ChargesEnum.chgSafeCustody)
            lblnPosted = True
            ldtmWorkingDate = FetchWorkingDate(BranchCode)
            If lPlAc <> 0 Then
                With objbDailyTrn
                    .AcNo = Me.AcNo
                    .BranchCode = Me.BranchCode
                    .TrnDate = ldtmWorkingDate
                    .Amount = Me.Charges
                    ' CrDr 6 is the entry the message below reports as the debit voucher for the
                    ' party.
                    .CrDr = 6
                    .TrnType = TransactionTypeEnum.CASH
                    .OperatorID = Me.Supervisor
                    .EntryNode = vNodeId
                    .Supervisor = Supervisor
                    .AuthorisationNode = vNodeId
                    .Particulars = "Custody Charges"
                    .ServiceTaxVoucherInfo = ServiceTaxVoucherInfo
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        ' TrnAuto is read after the insert to report the new transaction number.
                        sRtnMsg = "Dr Trf Voucher Generated For Party, Trans# " & .TrnAuto
                        ' TrnAuto is cleared and the account, side and particulars are changed
                        ' before the same object is reused for the second insert.
                        .TrnAuto = 0
                        .AcNo = lPlAc
                        ' CrDr 3 is the entry reported below as the credit to the profit-and-loss
                        ' account.
                        .CrDr = 3
                        .Particulars = "Custody Charges For A/c:" & Me.AcNo
                        .ServiceTaxVoucherInfo = ""
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            ' When called from Pass, sRtnMsg and Me.NotifyMsg are the same field,
                            ' so the party message set above is kept and the credit message is
                            ' added after it.
                            sRtnMsg = Me.NotifyMsg & "Cr PL A/c Trf Voucher Generated, Trans# " & .TrnAuto
                            ' Records the posted charge with the system-calculated amount and the
                            ' charged amount side by side.
                            Call AddRecToIncomeLekage(1, .BranchCode, .TrnDate, .TrnAuto, Me.AcNo, lPlAc, .CrDr, .Particulars, EnumCharges.ChargesEnum.chgSafeCustody, Me.ChargesPattern, _
                                    Me.ChargesSubPattern, Me.SysCalcCharges, Me.Charges)
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "genCustodyCharges", g_modName)
        End Try
        Return lblnPosted
    End Function
    ''' <summary>
    ''' Checks that a receipt can be returned: it needs a receipt number, must exist, must be
    ''' authorised and must not be delivered yet.
    ''' </summary>
    Public Function IsValidMainForReturn() As Boolean
        Try
            IsValidMainForReturn = True
            Select Case ReceiptNo
                Case 0
                    IsValidMainForReturn = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1323")
                    Exit Function
                Case Else
                    ' GetRecord replaces every property with the stored values, so any unsaved
                    ' changes on this object are lost.
                    If GetRecord(BranchCode, ReceiptNo) Then
                        ' This message is assigned, and the delivered message below is appended,
                        ' so a receipt that is both unauthorised and delivered reports both.
                        If Me.Authorised = 0 Then
                            IsValidMainForReturn = False
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1324") & "|"
                        End If
                        If Delivered = 1 Then
                            IsValidMainForReturn = False
                            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1325") & "|"
                            Exit Function
                        End If
                    Else
                        IsValidMainForReturn = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
                        Exit Function
                    End If
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidMainForReturn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Builds the charge description from the safe-custody charge master and the sub-pattern
    ''' record. It reads ChargesPattern and ChargesSubPattern from the object, not from the
    ''' argument. If only the sub-pattern is found, the result starts with " - ".
    ''' </summary>
    Private Function GetChargesDescr(ByVal intChgId As String) As String
        Dim objChgMaster As bChargesMaster
        Dim objChgSubPattern As bChargesSubPattern
        Dim lstrChgDescr As String
        Try
            lstrChgDescr = ""
            objChgMaster = New bChargesMaster
            If objChgMaster.GetRecord(EnumCharges.ChargesEnum.chgSafeCustody) = True Then
                lstrChgDescr = objChgMaster.Description
            End If
            objChgSubPattern = New bChargesSubPattern
            If objChgSubPattern.GetRecord(Me.ChargesPattern, Me.ChargesSubPattern) Then
                lstrChgDescr = lstrChgDescr & " - " & objChgSubPattern.Description
            End If
            GetChargesDescr = lstrChgDescr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getChargesDescr", g_modName)
        Finally
            ' Clears the local references whether or not the lookups failed.
            objChgMaster = Nothing
            objChgSubPattern = Nothing
        End Try
    End Function


End Class
