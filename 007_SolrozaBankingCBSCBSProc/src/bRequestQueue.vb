' Holds one request-queue record as typed properties and moves it between those properties and a
' DataTable supplied by dRequestQueue. GetRecord loads the table into the shared rsMain field, and
' FillProperties copies its first row into the properties, turning database nulls into 0, "" or
' DBNull.Value. InsertUpdateRecord works the other way: FillRs writes the properties back into the
' first row, turning 0 and "" into DBNull. The table then goes to the data layer, and the
' properties are reloaded from that same row. Because rsMain and dr are shared, FillProperties and
' FillRs only work after a table has been loaded. The pending checks and GetRecordForCheque only
' forward to the data layer, and every method rethrows its errors wrapped by LANVOVEXError.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bRequestQueue
    Inherits BusinessCommon

    ''' <summary>
    ''' gModuleName is passed with each method's name to LANVOVEXError whenever an exception is
    ''' rethrown, so errors name the class they came from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRequestQueue"

    ''' <summary>
    ''' The record key is filled from the "Code" column by FillProperties, but FillRs never writes
    ''' it back, so setting Code before saving does not change the row's Code.
    ''' </summary>
    Private mvarCode As Integer
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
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
    Private mvarCustID As Integer
    Public Property CustID() As Integer
        Get
            CustID = mvarCustID
        End Get
        Set(ByVal Value As Integer)
            mvarCustID = Value
        End Set
    End Property
    ''' <summary>
    ''' The account number is held as a Double. FillRs treats 0 as absent, so an account number of 0
    ''' is saved as null.
    ''' </summary>
    Private mvarAcno As Double
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Private mvarChannelID As Short
    Public Property ChannelID() As Short
        Get
            ChannelID = mvarChannelID
        End Get
        Set(ByVal Value As Short)
            mvarChannelID = Value
        End Set
    End Property
    Private mvarRequestID As Short
    Public Property RequestID() As Short
        Get
            RequestID = mvarRequestID
        End Get
        Set(ByVal Value As Short)
            mvarRequestID = Value
        End Set
    End Property
    Private mvarRequestDesc As String
    Public Property RequestDesc() As String
        Get
            RequestDesc = mvarRequestDesc
        End Get
        Set(ByVal Value As String)
            mvarRequestDesc = Value
        End Set
    End Property
    ''' <summary>
    ''' This is an Object rather than a Date so it can carry DBNull.Value, which FillProperties
    ''' assigns for a null column. FillRs passes DBNull.Value through as it is and maps Nothing to
    ''' DBNull.
    ''' </summary>
    Private mvarReqRecDate As Object
    Public Property ReqRecDate() As Object
        Get
            ReqRecDate = mvarReqRecDate
        End Get
        Set(ByVal Value As Object)
            mvarReqRecDate = Value
        End Set
    End Property
    Private mvarDelThru As String
    Public Property DelThru() As String
        Get
            DelThru = mvarDelThru
        End Get
        Set(ByVal Value As String)
            mvarDelThru = Value
        End Set
    End Property
    Private mvarDelOperator As Integer
    Public Property DelOperator() As Integer
        Get
            DelOperator = mvarDelOperator
        End Get
        Set(ByVal Value As Integer)
            mvarDelOperator = Value
        End Set
    End Property
    Private mvarDelSupervisor As Integer
    Public Property DelSupervisor() As Integer
        Get
            DelSupervisor = mvarDelSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarDelSupervisor = Value
        End Set
    End Property
    Private mvarCustAdderss As String
    Public Property CustAdderss() As String
        Get
            CustAdderss = mvarCustAdderss
        End Get
        Set(ByVal Value As String)
            mvarCustAdderss = Value
        End Set
    End Property
    ''' <summary>
    ''' Follows the same rule as ReqRecDate: DBNull.Value or Nothing both end up as a null column
    ''' when saved.
    ''' </summary>
    Private mvarDelDate As Object
    Public Property DelDate() As Object
        Get
            DelDate = mvarDelDate
        End Get
        Set(ByVal Value As Object)
            mvarDelDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Status is the one numeric field that FillRs writes without the zero-to-null mapping, so a
    ''' Status of 0 is stored as 0, not as null.
    ''' </summary>
    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Private mvarRefNo As String
    Public Property RefNo() As String
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal Value As String)
            mvarRefNo = Value
        End Set
    End Property
    Private mvarCardNumber As Decimal
    Public Property CardNumber() As Decimal
        Get
            CardNumber = mvarCardNumber
        End Get
        Set(ByVal Value As Decimal)
            mvarCardNumber = Value
        End Set
    End Property
    Private mvarLoanType As Short
    Public Property LoanType() As Short
        Get
            LoanType = mvarLoanType
        End Get
        Set(ByVal Value As Short)
            mvarLoanType = Value
        End Set
    End Property
    Private mvarLoanAmount As Decimal
    Public Property LoanAmount() As Decimal
        Get
            LoanAmount = mvarLoanAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanAmount = Value
        End Set
    End Property
    Private mvarLoanMonths As Integer
    Public Property LoanMonths() As Integer
        Get
            LoanMonths = mvarLoanMonths
        End Get
        Set(ByVal Value As Integer)
            mvarLoanMonths = Value
        End Set
    End Property
    Private mvarDDOwnBranch As Short
    Public Property DDOwnBranch() As Short
        Get
            DDOwnBranch = mvarDDOwnBranch
        End Get
        Set(ByVal Value As Short)
            mvarDDOwnBranch = Value
        End Set
    End Property
    Private mvarDDDrAcNo As Long
    Public Property DDDrAcNo() As Long
        Get
            DDDrAcNo = mvarDDDrAcNo
        End Get
        Set(ByVal Value As Long)
            mvarDDDrAcNo = Value
        End Set
    End Property
    Private mvarDDBank As Integer
    Public Property DDBank() As Integer
        Get
            DDBank = mvarDDBank
        End Get
        Set(ByVal Value As Integer)
            mvarDDBank = Value
        End Set
    End Property
    Private mvarDDBranch As Integer
    Public Property DDBranch() As Integer
        Get
            DDBranch = mvarDDBranch
        End Get
        Set(ByVal Value As Integer)
            mvarDDBranch = Value
        End Set
    End Property
    Private mvarDDFavouring As String
    Public Property DDFavouring() As String
        Get
            DDFavouring = mvarDDFavouring
        End Get
        Set(ByVal Value As String)
            mvarDDFavouring = Value
        End Set
    End Property
    Private mvarDDAmount As Decimal
    Public Property DDAmount() As Decimal
        Get
            DDAmount = mvarDDAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarDDAmount = Value
        End Set
    End Property
    Private mvarDDForState As Integer
    Public Property DDForState() As Integer
        Get
            DDForState = mvarDDForState
        End Get
        Set(ByVal Value As Integer)
            mvarDDForState = Value
        End Set
    End Property
    Private mvarDDForCity As Integer
    Public Property DDForCity() As Integer
        Get
            DDForCity = mvarDDForCity
        End Get
        Set(ByVal Value As Integer)
            mvarDDForCity = Value
        End Set
    End Property
    Private mvarDDCollectionState As Integer
    Public Property DDCollectionState() As Integer
        Get
            DDCollectionState = mvarDDCollectionState
        End Get
        Set(ByVal Value As Integer)
            mvarDDCollectionState = Value
        End Set
    End Property
    Private mvarDDCollectionCity As Integer
    Public Property DDCollectionCity() As Integer
        Get
            DDCollectionCity = mvarDDCollectionCity
        End Get
        Set(ByVal Value As Integer)
            mvarDDCollectionCity = Value
        End Set
    End Property
    Private mvarDDCollectionBranch As Integer
    Public Property DDCollectionBranch() As Integer
        Get
            DDCollectionBranch = mvarDDCollectionBranch
        End Get
        Set(ByVal Value As Integer)
            mvarDDCollectionBranch = Value
        End Set
    End Property
    Private mvarCompanyCode As Integer
    Public Property CompanyCode() As Integer
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As Integer)
            mvarCompanyCode = Value
        End Set
    End Property
    Private mvarProductCode As Integer
    Public Property ProductCode() As Integer
        Get
            ProductCode = mvarProductCode
        End Get
        Set(ByVal Value As Integer)
            mvarProductCode = Value
        End Set
    End Property
    Private mvarProductType As Integer
    Public Property ProductType() As Integer
        Get
            ProductType = mvarProductType
        End Get
        Set(ByVal Value As Integer)
            mvarProductType = Value
        End Set
    End Property
    Private mvarUnitAmount As Decimal
    Public Property UnitAmount() As Decimal
        Get
            UnitAmount = mvarUnitAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarUnitAmount = Value
        End Set
    End Property
    Private mvarUnitCurrency As String
    Public Property UnitCurrency() As String
        Get
            ' Appending "" makes the getter return "" instead of Nothing when the field was never
            ' set. The applicant string properties below use the same rule, so callers never see
            ' Nothing from them.
            UnitCurrency = mvarUnitCurrency & ""
        End Get
        Set(ByVal Value As String)
            mvarUnitCurrency = Value
        End Set
    End Property
    Private mvarPeriodMonths As Integer
    Public Property PeriodMonths() As Integer
        Get
            PeriodMonths = mvarPeriodMonths
        End Get
        Set(ByVal Value As Integer)
            mvarPeriodMonths = Value
        End Set
    End Property
    Private mvarNoOfUnits As Integer
    Public Property NoOfUnits() As Integer
        Get
            NoOfUnits = mvarNoOfUnits
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfUnits = Value
        End Set
    End Property
    Private mvarTotalAmount As Decimal
    Public Property TotalAmount() As Decimal
        Get
            TotalAmount = mvarTotalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalAmount = Value
        End Set
    End Property
    Private mvarApplicantName As String
    Public Property ApplicantName() As String
        Get
            ApplicantName = mvarApplicantName & ""
        End Get
        Set(ByVal Value As String)
            mvarApplicantName = Value
        End Set
    End Property
    Private mvarApplicantAddr1 As String
    Public Property ApplicantAddr1() As String
        Get
            ApplicantAddr1 = mvarApplicantAddr1 & ""
        End Get
        Set(ByVal Value As String)
            mvarApplicantAddr1 = Value
        End Set
    End Property
    Private mvarApplicantAddr2 As String
    Public Property ApplicantAddr2() As String
        Get
            ApplicantAddr2 = mvarApplicantAddr2 & ""
        End Get
        Set(ByVal Value As String)
            mvarApplicantAddr2 = Value
        End Set
    End Property
    Private mvarApplicantAddr3 As String
    Public Property ApplicantAddr3() As String
        Get
            ApplicantAddr3 = mvarApplicantAddr3 & ""
        End Get
        Set(ByVal Value As String)
            mvarApplicantAddr3 = Value
        End Set
    End Property
    Private mvarApplicantCityName As String
    Public Property ApplicantCityName() As String
        Get
            ApplicantCityName = mvarApplicantCityName & ""
        End Get
        Set(ByVal Value As String)
            mvarApplicantCityName = Value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is a String while the property is a Long. VB's implicit conversion runs on
    ''' every set and get: setting 123456 stores "123456", and reading it parses that text back to
    ''' 123456.
    ''' </summary>
    Private mvarApplicantPinCode As String
    Public Property ApplicantPinCode() As Long
        Get
            ApplicantPinCode = mvarApplicantPinCode
        End Get
        Set(ByVal Value As Long)
            mvarApplicantPinCode = Value
        End Set
    End Property
    ''' <summary>
    ''' A Date can't be Nothing, so this field does not use the IIf null pattern. It is loaded
    ''' through GetDateFromDB and saved through GetDateForDB instead.
    ''' </summary>
    Private mvarApplicantBirthDate As Date
    Public Property ApplicantBirthDate() As Date
        Get
            ApplicantBirthDate = mvarApplicantBirthDate
        End Get
        Set(ByVal Value As Date)
            mvarApplicantBirthDate = Value
        End Set
    End Property

    ''' <summary>
    ''' rsMain holds the table from the last GetRecord call, and dr points at one of its rows.
    ''' FillProperties, FillRs and InsertUpdateRecord all work on these two fields, not on their own
    ''' copies.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow
    ''' <summary>
    ''' Copies the columns of rsMain's first row into the properties. A null numeric column becomes
    ''' 0, a null string column becomes "", and a null date column stays DBNull.Value. The table
    ''' must hold at least one row: on an empty table Rows(0) throws, and the error leaves wrapped
    ''' by LANVOVEXError. Each column value is converted implicitly to its property's type, so a
    ''' value that doesn't fit, such as one too large for a Short, also throws.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            ' IIf evaluates both branches, so the column is read even when it is null. That is
            ' harmless here, because reading a DBNull column does not throw.
            Code = IIf(IsDBNull(dr("Code")), 0, dr("Code"))
            BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            CustID = IIf(IsDBNull(dr("CustID")), 0, dr("CustID"))
            Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))
            ChannelID = IIf(IsDBNull(dr("ChannelID")), 0, dr("ChannelID"))
            RequestID = IIf(IsDBNull(dr("RequestID")), 0, dr("RequestID"))
            RequestDesc = IIf(IsDBNull(dr("RequestDesc")), "", dr("RequestDesc"))
            ' A null date is kept as DBNull.Value, not Nothing. FillRs then writes it back
            ' unchanged as DBNull.
            ReqRecDate = IIf(IsDBNull(dr("ReqRecDate")), DBNull.Value, dr("ReqRecDate"))
            DelThru = IIf(IsDBNull(dr("DelThru")), "", dr("DelThru"))
            DelOperator = IIf(IsDBNull(dr("DelOperator")), 0, dr("DelOperator"))
            DelSupervisor = IIf(IsDBNull(dr("DelSupervisor")), 0, dr("DelSupervisor"))
            CustAdderss = IIf(IsDBNull(dr("CustAdderss")), "", dr("CustAdderss"))
            DelDate = IIf(IsDBNull(dr("DelDate")), DBNull.Value, dr("DelDate"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            RefNo = IIf(IsDBNull(dr("RefNo")), "", dr("RefNo"))
            CardNumber = IIf(IsDBNull(dr("CardNumber")), 0, dr("CardNumber"))
            LoanType = IIf(IsDBNull(dr("LoanType")), 0, dr("LoanType"))
            LoanAmount = IIf(IsDBNull(dr("LoanAmount")), 0, dr("LoanAmount"))
            LoanMonths = IIf(IsDBNull(dr("LoanMonths")), 0, dr("LoanMonths"))
            DDOwnBranch = IIf(IsDBNull(dr("DDOwnBranch")), 0, dr("DDOwnBranch"))
            DDDrAcNo = IIf(IsDBNull(dr("DDDrAcNo")), 0, dr("DDDrAcNo"))
            DDBank = IIf(IsDBNull(dr("DDBank")), 0, dr("DDBank"))
            DDBranch = IIf(IsDBNull(dr("DDBranch")), 0, dr("DDBranch"))
            DDFavouring = IIf(IsDBNull(dr("DDFavouring")), "", dr("DDFavouring"))
            DDAmount = IIf(IsDBNull(dr("DDAmount")), 0, dr("DDAmount"))
            DDForState = IIf(IsDBNull(dr("DDForState")), 0, dr("DDForState"))
            DDForCity = IIf(IsDBNull(dr("DDForCity")), 0, dr("DDForCity"))
            DDCollectionState = IIf(IsDBNull(dr("DDCollectionState")), 0, dr("DDCollectionState"))
            DDCollectionCity = IIf(IsDBNull(dr("DDCollectionCity")), 0, dr("DDCollectionCity"))
            DDCollectionBranch = IIf(IsDBNull(dr("DDCollectionBranch")), 0, dr("DDCollectionBranch"))
            CompanyCode = IIf(IsDBNull(dr("CompanyCode")), 0, dr("CompanyCode"))
            ProductCode = IIf(IsDBNull(dr("ProductCode")), 0, dr("ProductCode"))
            ProductType = IIf(IsDBNull(dr("ProductType")), 0, dr("ProductType"))
            UnitAmount = IIf(IsDBNull(dr("UnitAmount")), 0, dr("UnitAmount"))
            UnitCurrency = IIf(IsDBNull(dr("UnitCurrency")), "", dr("UnitCurrency"))
            PeriodMonths = IIf(IsDBNull(dr("PeriodMonths")), 0, dr("PeriodMonths"))
            NoOfUnits = IIf(IsDBNull(dr("NoOfUnits")), 0, dr("NoOfUnits"))
            TotalAmount = IIf(IsDBNull(dr("TotalAmount")), 0, dr("TotalAmount"))
            ApplicantName = IIf(IsDBNull(dr("ApplicantName")), "", dr("ApplicantName"))
            ApplicantAddr1 = IIf(IsDBNull(dr("ApplicantAddr1")), "", dr("ApplicantAddr1"))
            ApplicantAddr2 = IIf(IsDBNull(dr("ApplicantAddr2")), "", dr("ApplicantAddr2"))
            ApplicantAddr3 = IIf(IsDBNull(dr("ApplicantAddr3")), "", dr("ApplicantAddr3"))
            ApplicantCityName = IIf(IsDBNull(dr("ApplicantCityName")), "", dr("ApplicantCityName"))
            ' A null pin code comes back as 0, which the String backing field stores as "0".
            ApplicantPinCode = IIf(IsDBNull(dr("ApplicantPinCode")), 0, dr("ApplicantPinCode"))
            ApplicantBirthDate = GetDateFromDB(dr("ApplicantBirthDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties back into rsMain's first row, reversing FillProperties: 0, "" and
    ''' Nothing become DBNull. A round trip therefore keeps nulls, for example LoanAmount null to 0
    ''' and back to null. It also means a real value of 0 or "" cannot be saved, with Status as the
    ''' exception.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' The first row is always used, whichever row the caller last assigned to dr.
            dr = rsMain.Rows(0)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("CustID") = IIf(CustID = 0, DBNull.Value, CustID)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("ChannelID") = IIf(ChannelID = 0, DBNull.Value, ChannelID)
            dr("RequestID") = IIf(RequestID = 0, DBNull.Value, RequestID)
            dr("RequestDesc") = IIf(RequestDesc = "", DBNull.Value, RequestDesc)
            ' IsNothing is false for DBNull.Value, so a date loaded as null is written back as
            ' DBNull.Value by the else branch. Only a date left as Nothing takes the first branch.
            dr("ReqRecDate") = IIf(IsNothing(ReqRecDate), DBNull.Value, ReqRecDate)
            dr("DelThru") = IIf(DelThru = "", DBNull.Value, DelThru)
            dr("DelOperator") = IIf(DelOperator = 0, DBNull.Value, DelOperator)
            dr("DelSupervisor") = IIf(DelSupervisor = 0, DBNull.Value, DelSupervisor)
            dr("CustAdderss") = IIf(CustAdderss = "", DBNull.Value, CustAdderss)
            dr("DelDate") = IIf(IsNothing(DelDate), DBNull.Value, DelDate)
            dr("Status") = Status
            dr("RefNo") = IIf(RefNo = "", DBNull.Value, RefNo)
            dr("CardNumber") = IIf(CardNumber = 0, DBNull.Value, CardNumber)
            dr("LoanType") = IIf(LoanType = 0, DBNull.Value, LoanType)
            dr("LoanAmount") = IIf(LoanAmount = 0, DBNull.Value, LoanAmount)
            dr("LoanMonths") = IIf(LoanMonths = 0, DBNull.Value, LoanMonths)
            dr("DDOwnBranch") = IIf(DDOwnBranch = 0, DBNull.Value, DDOwnBranch)
            dr("DDDrAcNo") = IIf(DDDrAcNo = 0, DBNull.Value, DDDrAcNo)
            dr("DDBank") = IIf(DDBank = 0, DBNull.Value, DDBank)
            dr("DDBranch") = IIf(DDBranch = 0, DBNull.Value, DDBranch)
            dr("DDFavouring") = IIf(DDFavouring = "", DBNull.Value, DDFavouring)
            dr("DDAmount") = IIf(DDAmount = 0, DBNull.Value, DDAmount)
            dr("DDForState") = IIf(DDForState = 0, DBNull.Value, DDForState)
            dr("DDForCity") = IIf(DDForCity = 0, DBNull.Value, DDForCity)
            dr("DDCollectionState") = IIf(DDCollectionState = 0, DBNull.Value, DDCollectionState)
            dr("DDCollectionCity") = IIf(DDCollectionCity = 0, DBNull.Value, DDCollectionCity)
            dr("DDCollectionBranch") = IIf(DDCollectionBranch = 0, DBNull.Value, DDCollectionBranch)
            dr("CompanyCode") = IIf(CompanyCode = 0, DBNull.Value, CompanyCode)
            dr("ProductCode") = IIf(ProductCode = 0, DBNull.Value, ProductCode)
            dr("ProductType") = IIf(ProductType = 0, DBNull.Value, ProductType)
            dr("UnitAmount") = IIf(UnitAmount = 0, DBNull.Value, UnitAmount)
            dr("UnitCurrency") = IIf(UnitCurrency = "", DBNull.Value, UnitCurrency)
            dr("PeriodMonths") = IIf(PeriodMonths = 0, DBNull.Value, PeriodMonths)
            dr("NoOfUnits") = IIf(NoOfUnits = 0, DBNull.Value, NoOfUnits)
            dr("TotalAmount") = IIf(TotalAmount = 0, DBNull.Value, TotalAmount)
            dr("ApplicantName") = IIf(ApplicantName = "", DBNull.Value, ApplicantName)
            dr("ApplicantAddr1") = IIf(ApplicantAddr1 = "", DBNull.Value, ApplicantAddr1)
            dr("ApplicantAddr2") = IIf(ApplicantAddr2 = "", DBNull.Value, ApplicantAddr2)
            dr("ApplicantAddr3") = IIf(ApplicantAddr3 = "", DBNull.Value, ApplicantAddr3)
            dr("ApplicantCityName") = IIf(ApplicantCityName = "", DBNull.Value, ApplicantCityName)
            dr("ApplicantPinCode") = IIf(ApplicantPinCode = 0, DBNull.Value, ApplicantPinCode)
            ' The birth date goes through GetDateForDB rather than the IIf pattern, because a Date
            ' value is never 0, "" or Nothing.
            dr("ApplicantBirthDate") = GetDateForDB(ApplicantBirthDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the record for pCode into rsMain and fills the properties from it. It returns True
    ''' only when at least one row came back. When none did, the function keeps its default of
    ''' False.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Short) As Boolean
        Try
            Dim objData As New dRequestQueue
            rsMain = objData.GetRecord(pCode, Nothing)
            ' With no rows, rsMain is still replaced by the empty table, but the properties keep
            ' whatever values they held before.
            If rsMain.Rows.Count = 0 Then GoTo EXITPROC
            FillProperties()

            GetRecord = True
EXITPROC:
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties through the data layer and returns the data layer's Boolean
    ''' result. UpdateMode is passed ByRef but is only read here. For an update, a table must
    ''' already be loaded, either by an earlier GetRecord call or by the fallback below.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objData As New dRequestQueue
            ' An insert always reloads via GetRecord(0), which gives a table whose columns NewRow
            ' can copy. An update reloads only when nothing has been loaded yet. `Or` evaluates
            ' both comparisons, which is harmless here.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then GetRecord(0)
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' NewRow builds a row with the table's columns, and Rows.Add appends it. FillRs
                ' writes into Rows(0), so the appended row is the one it fills when the table from
                ' GetRecord(0) had no rows.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            FillRs()
            ' The whole table, with the row just filled, is handed to the data layer.
            Dim bAns As Boolean = objData.InsertUpdateRecord(rsMain)
            ' The properties are reread from the first row after the save. Any zero or empty value
            ' that FillRs turned into null comes back as 0 or "". Any value the data layer left in
            ' the row becomes visible through the properties.
            FillProperties()
            objData = Nothing
            If bAns Then

            End If
            InsertUpdateRecord = bAns
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the account number and request id to the data layer and returns its answer. Neither
    ''' rsMain nor the properties are touched.
    ''' </summary>
    Public Function IsReqeustPending(ByVal pAcNo As Long, ByVal pRequestId As Short) As Boolean
        Try
            Dim objData As New dRequestQueue
            IsReqeustPending = objData.IsReqeustPending(pAcNo, pRequestId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReqeustPending", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same forwarding as IsReqeustPending, but keyed by customer number, and with the loan type
    ''' also passed to the data layer.
    ''' </summary>
    Public Function IsReqeustPendingForCustNo(ByVal pCustNo As Long, ByVal pRequestId As Short, ByVal pLoanType As Short) As Boolean
        Try
            Dim objData As New dRequestQueue
            IsReqeustPendingForCustNo = objData.IsReqeustPendingForCustNo(pCustNo, pRequestId, pLoanType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReqeustPending", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table directly. It does not replace rsMain or change any property,
    ''' so it can be called at any point without disturbing a loaded record.
    ''' </summary>
    Public Function GetRecordForCheque() As DataTable
        Try
            Dim objData As New dRequestQueue
            GetRecordForCheque = objData.GetRecordForCheque
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForCheque", gModuleName)
        End Try
    End Function
End Class
