' Business object for one customer inward cheque transaction record. GetRecord asks the
' dCustomerInwardChqTrn data layer for a row by its Auto key, keeps the result in rsMain and
' copies row 0 into the properties through FillProperties. InsertUpdateRecord goes the other way:
' FillRs writes the properties into row 0 of rsMain, the data layer saves the table, and the
' properties are then refreshed from that row. Because rsMain is shared by these calls, an update
' needs a prior GetRecord, while an insert builds its own row. Every public method wraps failures
' with LANVOVEXError, passing its own name and gModuleName.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSBusiness
Imports Solroza.Banking.CBS.CBSBusiness.AccountMaster

Partial Public Class bCustomerInwardChqTrn
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch block together with the method name.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerInwardChqTrn"

    Private mvarAuto As Integer 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarCustNo As Integer 'local copy
    ''' <summary>
    ''' Account number held as a Double; it is also the key passed to gAccountName and gCustomerID.
    ''' </summary>
    Private mvarAcno As Double 'local copy
    Private mvarPages As Short 'local copy
    Private mvarSeries As String 'local copy
    Private mvarStartNo As Integer 'local copy
    Private mvarNoofBooks As Integer 'local copy
    ''' <summary>
    ''' Typed Object rather than Date so that it can hold DBNull.Value when the column is null;
    ''' AuthoDate is handled the same way.
    ''' </summary>
    Private mvarEntryDate As Object 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthoDate As Object 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    ''' <summary>
    ''' Despatch and DespatchAutho exist only in memory: neither FillProperties nor FillRs reads or
    ''' writes a column for them.
    ''' </summary>
    Private mvarDespatch As Short 'local copy
    Private mvarDespatchAutho As Short 'local copy
    Private mvarByTeller As Short 'local copy
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private mvarEntryFrom As String 'local copy
    Private mvarDispatchThru As String 'local copy
    Private mvarDispatchRegNo As String 'local copy
    Private mvarIssueCharges As Decimal 'local copy
    Private mvarWaiveInd As Short 'local copy
    Private mvarWaiveCharges As Decimal 'local copy
    Private mvarPatternNo As String 'local copy
    Private mvarSubPatternNo As String 'local copy
    ''' <summary>
    ''' PatternDesc, CustomerName and AcType are worked out by GetRecord from other values and are
    ''' never written back by FillRs.
    ''' </summary>
    Public PatternDesc As String
    Public CustomerName As String
    Public AcType As String
    Private mvarCurrencyCode As String 'local copy
    Private mVarPostageCharges As Decimal
    Private mVarPostagePatternNo As String
    Private mVarPostageSubPatternNo As String
    Private mVarParticulars As String
    Private mvarChequeType As Integer
    Private mvarChequeValidity As Integer
    ''' <summary>
    ''' Holds the single-row table shared by GetRecord, FillProperties, FillRs and
    ''' InsertUpdateRecord; every read and write uses Rows(0).
    ''' </summary>
    Private rsMain As DataTable

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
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
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
        End Set
    End Property
    Public Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property
    Public Property StartNo() As Integer
        Get
            StartNo = mvarStartNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartNo = Value
        End Set
    End Property
    Public Property NoofBooks() As Integer
        Get
            NoofBooks = mvarNoofBooks
        End Get
        Set(ByVal Value As Integer)
            mvarNoofBooks = Value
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
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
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
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property Despatch() As Short
        Get
            Despatch = mvarDespatch
        End Get
        Set(ByVal Value As Short)
            mvarDespatch = Value
        End Set
    End Property
    Public Property DespatchAutho() As Short
        Get
            DespatchAutho = mvarDespatchAutho
        End Get
        Set(ByVal Value As Short)
            mvarDespatchAutho = Value
        End Set
    End Property
    Public Property ByTeller() As Short
        Get
            ByTeller = mvarByTeller
        End Get
        Set(ByVal Value As Short)
            mvarByTeller = Value
        End Set
    End Property
    Public Property EntryFrom() As String
        Get
            EntryFrom = mvarEntryFrom
        End Get
        Set(ByVal Value As String)
            mvarEntryFrom = Value
        End Set
    End Property
    Public Property DispatchThru() As String
        Get
            DispatchThru = mvarDispatchThru
        End Get
        Set(ByVal Value As String)
            mvarDispatchThru = Value
        End Set
    End Property
    Public Property DispatchRegNo() As String
        Get
            DispatchRegNo = mvarDispatchRegNo
        End Get
        Set(ByVal Value As String)
            mvarDispatchRegNo = Value
        End Set
    End Property
    Public Property IssueCharges() As Decimal
        Get
            IssueCharges = mvarIssueCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarIssueCharges = Value
        End Set
    End Property
    Public Property WaiveInd() As Short
        Get
            WaiveInd = mvarWaiveInd
        End Get
        Set(ByVal Value As Short)
            mvarWaiveInd = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is typed Object but its backing field is Decimal, so with Option Strict Off an
    ''' assigned value is converted to Decimal at run time.
    ''' </summary>
    Public Property WaiveCharges() As Object
        Get
            WaiveCharges = mvarWaiveCharges
        End Get
        Set(ByVal Value As Object)
            mvarWaiveCharges = Value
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
    Public Property SubPatternNo() As String
        Get
            SubPatternNo = mvarSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarSubPatternNo = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property PostageCharges() As Decimal
        Get
            PostageCharges = mVarPostageCharges
        End Get
        Set(ByVal Value As Decimal)
            mVarPostageCharges = Value
        End Set
    End Property
    Public Property PostagePatternNo() As String
        Get
            PostagePatternNo = mVarPostagePatternNo
        End Get
        Set(ByVal Value As String)
            mVarPostagePatternNo = Value
        End Set
    End Property

    Public Property PostageSubPatternNo() As String
        Get
            PostageSubPatternNo = mVarPostageSubPatternNo
        End Get
        Set(ByVal Value As String)
            mVarPostageSubPatternNo = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mVarParticulars
        End Get
        Set(ByVal Value As String)
            mVarParticulars = Value
        End Set
    End Property
    Public Property ChequeType() As Integer
        Get
            ChequeType = mvarChequeType
        End Get
        Set(ByVal Value As Integer)
            mvarChequeType = Value
        End Set
    End Property
    Public Property ChequeValidity() As Integer
        Get
            ChequeValidity = mvarChequeValidity
        End Get
        Set(ByVal Value As Integer)
            mvarChequeValidity = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must already hold at least one row. A
    ''' null number becomes 0 and a null string becomes "", while the two date columns keep
    ''' DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
            Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
            Pages = IIf(IsDBNull(.Rows(0).Item("Pages")), 0, .Rows(0).Item("Pages"))
            Series = IIf(IsDBNull(.Rows(0).Item("Series")), "", .Rows(0).Item("Series"))
            StartNo = IIf(IsDBNull(.Rows(0).Item("StartNo")), 0, .Rows(0).Item("StartNo"))
            NoofBooks = IIf(IsDBNull(.Rows(0).Item("NoOfBooks")), 0, .Rows(0).Item("NoOfBooks"))
            EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
            OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            AuthoDate = IIf(IsDBNull(.Rows(0).Item("AuthoDate")), DBNull.Value, .Rows(0).Item("AuthoDate"))
            Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            ByTeller = IIf(IsDBNull(.Rows(0).Item("ByTeller")), 0, .Rows(0).Item("ByTeller"))
            EntryFrom = IIf(IsDBNull(.Rows(0).Item("EntryFrom")), "", .Rows(0).Item("EntryFrom"))
            DispatchThru = IIf(IsDBNull(.Rows(0).Item("DispatchThru")), "", .Rows(0).Item("DispatchThru"))
            DispatchRegNo = IIf(IsDBNull(.Rows(0).Item("DispatchRegNo")), "", .Rows(0).Item("DispatchRegNo"))
            IssueCharges = IIf(IsDBNull(.Rows(0).Item("IssueCharges")), 0, .Rows(0).Item("IssueCharges"))
            WaiveInd = IIf(IsDBNull(.Rows(0).Item("WaiveInd")), 0, .Rows(0).Item("WaiveInd"))
            WaiveCharges = IIf(IsDBNull(.Rows(0).Item("WaiveCharges")), 0, .Rows(0).Item("WaiveCharges"))
            PatternNo = IIf(IsDBNull(.Rows(0).Item("PatternNo")), "", .Rows(0).Item("PatternNo"))
            SubPatternNo = IIf(IsDBNull(.Rows(0).Item("SubPatternNo")), "", .Rows(0).Item("SubPatternNo"))
            ' Sets the backing field directly instead of the CurrencyCode property; the effect is
            ' the same.
            mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
            PostageCharges = IIf(IsDBNull(.Rows(0).Item("PostageCharges")), 0, .Rows(0).Item("PostageCharges"))
            PostagePatternNo = IIf(IsDBNull(.Rows(0).Item("PostagePatternNo")), "", .Rows(0).Item("PostagePatternNo"))
            PostageSubPatternNo = IIf(IsDBNull(.Rows(0).Item("PostageSubPatternNo")), "", .Rows(0).Item("PostageSubPatternNo"))
            Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))

            ChequeType = IIf(IsDBNull(.Rows(0).Item("ChequeType")), 0, .Rows(0).Item("ChequeType"))
            ChequeValidity = IIf(IsDBNull(.Rows(0).Item("ChequeValidity")), 0, .Rows(0).Item("ChequeValidity"))
        End With
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes each property into row 0 of rsMain. Most numeric zeros and
    ''' empty strings are written as DBNull, so they come back as 0 or "" on the next load. For
    ''' example, CustNo 0 is stored as null and then read back as 0. AutoID is not copied, so the
    ''' Auto column keeps whatever the row already holds.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
            .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            .Rows(0).Item("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
            .Rows(0).Item("Series") = IIf(Series = "", DBNull.Value, Series)
            .Rows(0).Item("StartNo") = IIf(StartNo = 0, DBNull.Value, StartNo)
            .Rows(0).Item("NoOfBooks") = IIf(NoofBooks = 0, DBNull.Value, NoofBooks)
            ' IsNothing is used for the dates because an unset Object is Nothing, while a loaded
            ' null date is already DBNull.Value; both cases end up as DBNull in the column.
            .Rows(0).Item("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)
            .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0).Item("AuthoDate") = IIf(IsNothing(AuthoDate), DBNull.Value, AuthoDate)
            ' Authorised, Status and ByTeller are written as they are, with no null mapping, so 0
            ' is stored as 0 rather than null.
            .Rows(0).Item("Authorised") = Authorised
            .Rows(0).Item("Status") = Status
            .Rows(0).Item("ByTeller") = ByTeller
            ' This test is IsNothing, not an empty-string check, so EntryFrom "" is stored as an
            ' empty string while the other text columns turn "" into null.
            .Rows(0).Item("EntryFrom") = IIf(IsNothing(EntryFrom), DBNull.Value, EntryFrom)
            .Rows(0).Item("DispatchThru") = IIf(DispatchThru = "", DBNull.Value, DispatchThru)
            .Rows(0).Item("DispatchRegNo") = IIf(DispatchRegNo = "", DBNull.Value, DispatchRegNo)
            ' The charge and waiver columns are also written as they are, so a zero amount stays 0
            ' in the row.
            .Rows(0).Item("IssueCharges") = IssueCharges
            .Rows(0).Item("WaiveInd") = WaiveInd
            .Rows(0).Item("WaiveCharges") = WaiveCharges
            .Rows(0).Item("PatternNo") = IIf(mvarPatternNo = "", DBNull.Value, mvarPatternNo)
            .Rows(0).Item("SubPatternNo") = IIf(mvarSubPatternNo = "", DBNull.Value, mvarSubPatternNo)
            .Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            .Rows(0).Item("PostageCharges") = PostageCharges
            .Rows(0).Item("PostagePatternNo") = IIf(mVarPostagePatternNo = "", DBNull.Value, mVarPostagePatternNo)
            .Rows(0).Item("PostageSubPatternNo") = IIf(mVarPostageSubPatternNo = "", DBNull.Value, mVarPostageSubPatternNo)
            .Rows(0).Item("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            .Rows(0).Item("ChequeType") = IIf(ChequeType = 0, DBNull.Value, ChequeType)
            .Rows(0).Item("ChequeValidity") = IIf(ChequeValidity = 0, DBNull.Value, ChequeValidity)
        End With

    End Sub
    ''' <summary>
    ''' Loads the record whose Auto key is lgAuto and returns True only when a row is found. When
    ''' nothing is found, the result stays at its default of False and the properties are left as
    ''' they were. InsertUpdateRecord depends on that when it calls GetRecord(0).
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Const cFunName As String = "GetRecord"
        Dim da As dCustomerInwardChqTrn
        Try
            da = New dCustomerInwardChqTrn
            rsMain = da.GetRecord(lgAuto)
            ' With Option Strict Off, the row count converts to a Boolean: 0 is False and any
            ' other count is True.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                ' The extra fields are filled only after FillProperties, because they depend on
                ' the Acno, PatternNo and SubPatternNo it has just set.
                Me.CustomerName = gAccountName(Me.Acno)
                Me.AcType = CStr(Me(Acno))
                ' Gets the description of the charge pattern and sub-pattern; it is "" when no
                ' such pattern exists.
                PatternDesc = GetPatternName(PatternNo, SubPatternNo)
            End If
        Catch ex As Exception
            ' Every exception, including one raised by the data layer, is rethrown wrapped with
            ' this method's and this module's names.
            Throw LANVOVEXError(ex, cFunName, gModuleName)
        Finally
            da = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values. For Insert, or when nothing has been loaded yet, it first
    ''' builds a fresh row. Otherwise it overwrites row 0 of the table loaded by the last GetRecord.
    ''' The return value is whatever the data layer's save returns, and UpdateMode is only read
    ''' here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Const cFunName As String = "InsertUpdateRecord"
        Dim rsNew As DataRow
        Dim da As dCustomerInwardChqTrn
        Try
            da = New dCustomerInwardChqTrn
            ' Or evaluates both sides; in either case a new table is built, so a previously loaded
            ' row is never reused for an insert.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' GetRecord(0) gives rsMain the column layout needed by NewRow and the named Item
                ' calls in FillRs. Because no row is expected for key 0, FillProperties is skipped
                ' and the values the caller set are kept. If key 0 did return a row, FillRs would
                ' write over that row and not the new one.
                GetRecord(0)
                rsNew = rsMain.NewRow
                rsMain.Rows.Add(rsNew)
                ' Only on the insert path: when the caller gave just an account number, the
                ' customer number is looked up from it. For example, with Acno set and CustNo 0,
                ' CustNo becomes gCustomerID(Acno).
                If mvarCustNo = 0 Then mvarCustNo = CInt(gCustomerID(mvarAcno))
            End If
            FillRs()
            ' The whole table is passed to the data layer, which decides between insert and update
            ' for the row.
            InsertUpdateRecord = da.InsertUpdateRecord(rsMain)
            da = Nothing
            If InsertUpdateRecord = True Then
                ' After a successful save, the properties are re-read from row 0. Values that went
                ' through the DBNull mapping in FillRs therefore come back as 0 or "", in the same
                ' form GetRecord would give.
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunName, gModuleName)
        Finally
            da = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up the charge sub-pattern through bChargesSubPattern and returns its Description, or
    ''' "" when GetRecord finds no match for the pair of numbers.
    ''' </summary>
    Public Function GetPatternName(ByVal pPatNo As String, ByVal pSubPatNo As String) As String
        Const cFunName As String = "GetPatternName"
        Dim rsTemp As bChargesSubPattern
        Try
            rsTemp = New bChargesSubPattern
            If rsTemp.GetRecord(pPatNo, pSubPatNo) Then
                GetPatternName = rsTemp.Description
            Else
                GetPatternName = ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunName, gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the branch, account, page count, series and start number straight to the data layer
    ''' and returns its result. It neither reads nor changes this object's properties or rsMain, so
    ''' it can be called without loading a record first.
    ''' </summary>
    Public Function DeleteChequeBookAuthorised(ByVal pBranchId As Integer, _
                                               ByVal pAcNo As Double, _
                                               ByVal pPages As Short, _
                                               ByVal pSeries As String, _
                                               ByVal pStartNo As Integer) As Boolean

        Const cFunName As String = "DeleteChequeBookAuthorised"
        Dim da As dCustomerInwardChqTrn
        Try
            da = New dCustomerInwardChqTrn
            DeleteChequeBookAuthorised = da.DeleteChequeBookAuthorised(pBranchId, pAcNo, pPages, pSeries, pStartNo)
        Catch ex As Exception
            ' Failures are wrapped the same way as in the other methods, so callers see one
            ' exception type throughout this class.
            Throw LANVOVEXError(ex, cFunName, gModuleName)

        Finally
            da = Nothing
        End Try


    End Function

End Class
