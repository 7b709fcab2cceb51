' Holds one tax receive log record as typed properties and moves it between those properties and a
' DataTable row supplied by the dSTaxReceiveLog data layer. GetRecord loads a table into rsMain
' and copies row 0 into the properties through FillProperties. InsertUpdateRecord copies the
' properties back into row 0 through FillRs and hands the whole table to the data layer to save.
' rsMain and dr are state shared across these calls, so an update relies on an earlier GetRecord
' having left the target row in rsMain. The list and delete methods pass straight through to the
' data layer and leave that state alone.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bSTaxReceiveLog
    Inherits [BusinessCommon]

    ''' <summary>
    ''' Passed to LANVOVEXError so wrapped exceptions name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSTaxReceiveLog"

    ''' <summary>
    ''' FillProperties reads Auto from the row, but FillRs never writes it back, so changing Auto
    ''' has no effect on what InsertUpdateRecord saves.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
    ''' Typed as Object so it can carry DBNull.Value when the column is null; FillRs checks it with
    ''' IsDateNull rather than comparing with zero.
    ''' </summary>
    Public Property RefDate() As Object
        Get
            RefDate = mvarRefDate
        End Get
        Set(ByVal Value As Object)
            mvarRefDate = Value
        End Set
    End Property

    Public Property RefNo() As Integer
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal Value As Integer)
            mvarRefNo = Value
        End Set
    End Property

    Public Property ModuleID() As Short
        Get
            ModuleID = mvarModuleID
        End Get
        Set(ByVal Value As Short)
            mvarModuleID = Value
        End Set
    End Property

    Public Property Rate() As Decimal
        Get
            Rate = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
        End Set
    End Property

    Public Property ExemptionRate() As Decimal
        Get
            ExemptionRate = mvarExemptionRate
        End Get
        Set(ByVal Value As Decimal)
            mvarExemptionRate = Value
        End Set
    End Property

    Public Property LedgerCode() As Double
        Get
            LedgerCode = mvarLedgerCode
        End Get
        Set(ByVal Value As Double)
            mvarLedgerCode = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty string stands for no value here: FillProperties turns DBNull into "" and FillRs
    ''' turns "" back into DBNull.
    ''' </summary>
    Public Property SubLedgerCode() As String
        Get
            SubLedgerCode = mvarSubLedgerCode
        End Get
        Set(ByVal Value As String)
            mvarSubLedgerCode = Value
        End Set
    End Property

    Public Property DetailTaxFlag() As Short
        Get
            DetailTaxFlag = mvarDetailTaxFlag
        End Get
        Set(ByVal Value As Short)
            mvarDetailTaxFlag = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property VoucherNo() As Integer
        Get
            VoucherNo = mvarVoucherNo
        End Get
        Set(ByVal Value As Integer)
            mvarVoucherNo = Value
        End Set
    End Property

    Public Property IBITNo() As String
        Get
            IBITNo = mvarIBITNo
        End Get
        Set(ByVal Value As String)
            mvarIBITNo = Value
        End Set
    End Property

    Public Property ChargesType() As Short
        Get
            ChargesType = mvarChargesType
        End Get
        Set(ByVal Value As Short)
            mvarChargesType = Value
        End Set
    End Property

    Public Property Charges() As Decimal
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCharges = Value
        End Set
    End Property

    Public Property PatternNo() As String
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As String)
            mvarPatternNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs the "BillAmount" column and, like Amount and Charges, is written to the row as it
    ''' stands, so zero is stored as zero.
    ''' </summary>
    Public Property billamount() As Decimal
        Get
            billamount = mvarbillamount
        End Get
        Set(ByVal Value As Decimal)
            mvarbillamount = Value
        End Set
    End Property

    Public Property ExemptionAmt() As Decimal
        Get
            ExemptionAmt = mvarExemptionAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarExemptionAmt = Value
        End Set
    End Property

    Public Property PLAcNo() As Double
        Get
            PLAcNo = mvarPLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarPLAcNo = Value
        End Set
    End Property

    Public Property TerminalID() As Short
        Get
            TerminalID = mvarTerminalID
        End Get
        Set(ByVal Value As Short)
            mvarTerminalID = Value
        End Set
    End Property

    Public Property AuthoInd() As Short
        Get
            AuthoInd = mvarAuthoInd
        End Get
        Set(ByVal Value As Short)
            mvarAuthoInd = Value
        End Set
    End Property

    Public Property SupUserID() As Integer
        Get
            SupUserID = mvarSupUserID
        End Get
        Set(ByVal Value As Integer)
            mvarSupUserID = Value
        End Set
    End Property

    Public Property SupRunDate() As Object
        Get
            SupRunDate = mvarSupRunDate
        End Get
        Set(ByVal Value As Object)
            mvarSupRunDate = Value
        End Set
    End Property

    Public Property OprUserId() As Integer
        Get
            OprUserId = mvarOprUserId
        End Get
        Set(ByVal Value As Integer)
            mvarOprUserId = Value
        End Set
    End Property

    Public Property OprRunDate() As Object
        Get
            OprRunDate = mvarOprRunDate
        End Get
        Set(ByVal Value As Object)
            mvarOprRunDate = Value
        End Set
    End Property

    Public Property TaxCode() As Short
        Get
            TaxCode = mvarTaxCode
        End Get
        Set(ByVal Value As Short)
            mvarTaxCode = Value
        End Set
    End Property

    Public Property PartyAcno() As Double
        Get
            PartyAcno = mvarPartyAcno
        End Get
        Set(ByVal Value As Double)
            mvarPartyAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other Short properties, Status is written to the row without the zero-to-null
    ''' mapping, so a status of 0 is saved as 0.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property RefTable() As Short
        Get
            RefTable = mvarRefTable
        End Get
        Set(ByVal Value As Short)
            mvarRefTable = Value
        End Set
    End Property

    Public Property PLRefNo() As Integer
        Get
            PLRefNo = mvarPLRefNo
        End Get
        Set(ByVal Value As Integer)
            mvarPLRefNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing fields for the properties above; the three date fields are Object so that
    ''' FillProperties can leave DBNull.Value in them.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarRefDate As Object
    Private mvarRefNo As Integer
    Private mvarModuleID As Short
    Private mvarRate As Decimal
    Private mvarExemptionRate As Decimal
    Private mvarLedgerCode As Double
    Private mvarSubLedgerCode As String
    Private mvarDetailTaxFlag As Short
    Private mvarAmount As Decimal
    Private mvarVoucherNo As Integer
    Private mvarIBITNo As String
    Private mvarChargesType As Short
    Private mvarCharges As Decimal
    Private mvarPatternNo As String
    Private mvarbillamount As Decimal
    Private mvarExemptionAmt As Decimal
    Private mvarPLAcNo As Double
    Private mvarTerminalID As Short
    Private mvarAuthoInd As Short
    Private mvarSupUserID As Integer
    Private mvarSupRunDate As Object
    Private mvarOprUserId As Integer
    Private mvarOprRunDate As Object
    Private mvarTaxCode As Short
    Private mvarPartyAcno As Double
    Private mvarStatus As Short
    Private mvarRefTable As Short
    Private mvarPLRefNo As Integer

    ''' <summary>
    ''' Table last returned by the data layer's GetRecord; InsertUpdateRecord reuses it for updates
    ''' and passes it whole to the data layer's InsertUpdateRecord.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Current row, reassigned by FillProperties, FillRs and InsertUpdateRecord; each of them
    ''' points it at row 0 of rsMain or at the newly added row.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Precondition: rsMain holds at least one row. Only row 0 is read, and null columns become 0,
    ''' "" or DBNull.Value according to the property's type.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)


            ' IIf evaluates both branches and returns Object; with Option Strict Off the result is
            ' converted implicitly to the property's type, and a failing conversion is wrapped by
            ' the Catch below.
            Auto = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            ' Dates keep DBNull.Value rather than a zero value, so FillRs can later write them
            ' back as null through IsDateNull.
            RefDate = IIf(IsDBNull(dr("RefDate")), DBNull.Value, dr("RefDate"))
            RefNo = IIf(IsDBNull(dr("RefNo")), 0, dr("RefNo"))
            ModuleID = IIf(IsDBNull(dr("ModuleID")), 0, dr("ModuleID"))
            Rate = IIf(IsDBNull(dr("Rate")), 0, dr("Rate"))
            ExemptionRate = IIf(IsDBNull(dr("ExemptionRate")), 0, dr("ExemptionRate"))
            LedgerCode = IIf(IsDBNull(dr("LedgerCode")), 0, dr("LedgerCode"))
            SubLedgerCode = IIf(IsDBNull(dr("SubLedgerCode")), "", dr("SubLedgerCode"))
            DetailTaxFlag = IIf(IsDBNull(dr("DetailTaxFlag")), 0, dr("DetailTaxFlag"))
            Amount = IIf(IsDBNull(dr("Amount")), 0, dr("Amount"))
            VoucherNo = IIf(IsDBNull(dr("VoucherNo")), 0, dr("VoucherNo"))
            IBITNo = IIf(IsDBNull(dr("IBITNo")), "", dr("IBITNo"))
            ChargesType = IIf(IsDBNull(dr("ChargesType")), 0, dr("ChargesType"))
            Charges = IIf(IsDBNull(dr("Charges")), 0, dr("Charges"))
            PatternNo = IIf(IsDBNull(dr("PatternNo")), "", dr("PatternNo"))
            billamount = IIf(IsDBNull(dr("BillAmount")), 0, dr("BillAmount"))
            ExemptionAmt = IIf(IsDBNull(dr("ExemptionAmt")), 0, dr("ExemptionAmt"))
            ' The column name is "PLAcno", which differs in case from the property name.
            PLAcNo = IIf(IsDBNull(dr("PLAcno")), 0, dr("PLAcno"))
            TerminalID = IIf(IsDBNull(dr("TerminalID")), 0, dr("TerminalID"))
            AuthoInd = IIf(IsDBNull(dr("AuthoInd")), 0, dr("AuthoInd"))
            SupUserID = IIf(IsDBNull(dr("SupUserID")), 0, dr("SupUserID"))
            SupRunDate = IIf(IsDBNull(dr("SupRunDate")), DBNull.Value, dr("SupRunDate"))
            OprUserId = IIf(IsDBNull(dr("OprUserId")), 0, dr("OprUserId"))
            OprRunDate = IIf(IsDBNull(dr("OprRunDate")), DBNull.Value, dr("OprRunDate"))
            TaxCode = IIf(IsDBNull(dr("TaxCode")), 0, dr("TaxCode"))
            PartyAcno = IIf(IsDBNull(dr("PartyAcno")), 0, dr("PartyAcno"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            RefTable = IIf(IsDBNull(dr("RefTable")), 0, dr("RefTable"))
            PLRefNo = IIf(IsDBNull(dr("PLRefNo")), 0, dr("PLRefNo"))

            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties. Most zero numbers and empty strings are written as DBNull, so a
    ''' round trip is stable: BranchCode 0 is saved as null, and reading it back yields 0 again.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            ' Zero is treated as no value, so these columns can never hold a real 0 through this
            ' class.
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            ' A date is written only when IsDateNull says it is present; otherwise the column is
            ' set to null.
            dr("RefDate") = IIf(Not IsDateNull(RefDate), RefDate, DBNull.Value)
            dr("RefNo") = IIf(RefNo = 0, DBNull.Value, RefNo)
            dr("ModuleID") = IIf(ModuleID = 0, DBNull.Value, ModuleID)
            ' Rate, Amount, Charges, BillAmount and ExemptionAmt skip the zero-to-null mapping and
            ' take the backing field directly. For example, Rate 0 is stored as 0, while
            ' ExemptionRate 0 is stored as null.
            dr("Rate") = mvarRate
            dr("ExemptionRate") = IIf(ExemptionRate = 0, DBNull.Value, ExemptionRate)
            dr("LedgerCode") = IIf(LedgerCode = 0, DBNull.Value, LedgerCode)
            dr("SubLedgerCode") = IIf(SubLedgerCode = "", DBNull.Value, SubLedgerCode)
            dr("DetailTaxFlag") = IIf(DetailTaxFlag = 0, DBNull.Value, DetailTaxFlag)
            dr("Amount") = mvarAmount
            dr("VoucherNo") = IIf(VoucherNo = 0, DBNull.Value, VoucherNo)
            dr("IBITNo") = IIf(IBITNo = "", DBNull.Value, IBITNo)
            dr("ChargesType") = IIf(ChargesType = 0, DBNull.Value, ChargesType)
            dr("Charges") = mvarCharges
            dr("PatternNo") = IIf(PatternNo = "", DBNull.Value, PatternNo)
            dr("BillAmount") = mvarbillamount
            dr("ExemptionAmt") = mvarExemptionAmt
            dr("PLAcno") = IIf(PLAcNo = 0, DBNull.Value, PLAcNo)
            dr("TerminalID") = IIf(TerminalID = 0, DBNull.Value, TerminalID)
            dr("AuthoInd") = IIf(AuthoInd = 0, DBNull.Value, AuthoInd)
            dr("SupUserID") = IIf(SupUserID = 0, DBNull.Value, SupUserID)
            dr("SupRunDate") = IIf(Not IsDateNull(SupRunDate), SupRunDate, DBNull.Value)
            dr("OprUserId") = IIf(OprUserId = 0, DBNull.Value, OprUserId)
            dr("OprRunDate") = IIf(Not IsDateNull(OprRunDate), OprRunDate, DBNull.Value)
            dr("TaxCode") = IIf(TaxCode = 0, DBNull.Value, TaxCode)
            dr("PartyAcno") = IIf(PartyAcno = 0, DBNull.Value, PartyAcno)
            dr("Status") = Status
            dr("RefTable") = IIf(RefTable = 0, DBNull.Value, RefTable)
            dr("PLRefNo") = IIf(PLRefNo = 0, DBNull.Value, PLRefNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the data layer finds a row. Otherwise the function falls through with
    ''' Boolean's default of False, although rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pAuto As Integer) As Boolean
        Try
            rsMain = New dSTaxReceiveLog().GetRecord(pBranchId, pAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For an update, call GetRecord first so that rsMain holds the row to change. For an insert,
    ''' set BranchCode first, because it is used to fetch the table that receives the new row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim lData As New dSTaxReceiveLog
            ' Or evaluates both sides. When no table is cached, or when inserting, the table is
            ' fetched with the current branch code and an Auto of 0.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Call GetRecord(mvarBranchCode, 0)
            End If
            ' Insert appends a fresh row built from rsMain's columns; update works on the first
            ' row already loaded.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            ' Must run after rsMain and dr are prepared above, since FillRs writes into rsMain's
            ' row 0.
            FillRs()
            ' Returns the data layer's result. Errors are wrapped by LANVOVEXError with this method's
            ' name and gModuleName.
            InsertUpdateRecord = lData.InsertUpdateRecord(rsMain)
            lData = Nothing

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's table directly, without storing it in rsMain or changing any
    ''' property.
    ''' </summary>
    Public Function GetListByRefDate_No(ByVal pBranchId As Integer, ByVal pRefDate As Object, ByVal pRefNo As Integer) As DataTable
        Try
            Dim lList As DataTable
            lList = New dSTaxReceiveLog().GetListByRefDate_No(pBranchId, pRefDate, pRefNo)
            Return lList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByRefDate_No", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The argument order here is RefNo and then RefDate, the reverse of GetListByRefDate_No. The
    ''' result is whatever the data layer reports.
    ''' </summary>
    Public Function DeleteRecordsByRefNo_Date(ByVal pBranchId As Integer, ByVal pRefNo As Integer, ByVal pRefDate As Object) As Boolean
        Try
            DeleteRecordsByRefNo_Date = New dSTaxReceiveLog().DeleteRecordsByRefNo_Date(pBranchId, pRefNo, pRefDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecordsByRefNo_Date", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same as DeleteRecordsByRefNo_Date, but also passes pTaxCode to the data layer, which narrows
    ''' the delete to that tax code.
    ''' </summary>
    Public Function DeleteRecordsByRefNo_Date_TaxCode(ByVal pBranchId As Integer, ByVal pRefNo As Integer, ByVal pRefDate As Object, ByVal pTaxCode As Short) As Boolean
        Try
            DeleteRecordsByRefNo_Date_TaxCode = New dSTaxReceiveLog().DeleteRecordsByRefNo_Date_TaxCode(pBranchId, pRefNo, pRefDate, pTaxCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecordsByRefNo_Date_TaxCode", gModuleName)
        End Try
    End Function

End Class
