' Loads, edits and saves a record whose properties mirror the columns of one row in the DataTable
' rsMain, with the data-layer class dAmortiseIntChg doing the reading and writing. GetRecord fills
' rsMain and copies row 0 into the properties. InsertUpdateRecord either copies the properties
' back into row 0 for an update, or, for an insert, splits TotalAmount over the days from TrnDate
' to TillDate into one new row per period boundary. The boundaries come from the account's pattern
' and the bank parameters. The whole of rsMain is then passed to the data layer in a single call,
' and every failure is rethrown through LANVOVEXError with the method name and gModuleName.
Option Explicit On
Imports Solroza.Banking.CBS.CBSData.dAmortiseIntChg
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bAmortiseIntChg
    Inherits BusinessCommon

    ''' <summary>
    ''' Module identifier passed with the method name to every LANVOVEXError call in this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAmortiseIntChg"


#Region "Property Declarations"
    ''' <summary>
    ''' Backing fields for the row's columns; the three date fields are Object so they can hold
    ''' DBNull as well as a date.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarTrnDate As Object
    Private mvarTrnType As Short
    Private mvarCrDr As Short
    Private mvarRefAcNo As Double
    Private mvarVoucherNo As Integer
    Private mvarTotalAmount As Decimal
    Private mvarBaseGlPlAc As Double
    Private mvarToGlPlAc As Double
    Private mvarTillDate As Object
    Private mvarCurrentAmount As Decimal
    Private mvarTreatedOn As Object
    Private mvarAmortiseVoucherNo As Integer
    Private mvarParticulars As String
    Private mvarIsAmortised As Byte
#End Region

    ''' <summary>
    ''' Table shared by every method: GetRecord replaces it, FillProperties and FillRs touch only
    ''' row 0, InsertWithBreakUp prepends rows, and InsertUpdateRecord saves all of it. It stays
    ''' Nothing until GetRecord or InsertUpdateRecord first sets it.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' InsertWithBreakUp appends to this rather than replacing it, so messages from earlier failed
    ''' calls remain unless the caller resets it.
    ''' </summary>
    Private mvarErrorStr As String
    Public Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal pvarErrorStr As String)
            mvarErrorStr = pvarErrorStr
        End Set
    End Property


#Region "Declarations Of Property Get Let"

    Public Property IsAmortised() As Byte
        Get
            IsAmortised = mvarIsAmortised
        End Get
        Set(ByVal pvarIsAmortised As Byte)
            mvarIsAmortised = pvarIsAmortised
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal pvarParticulars As String)
            mvarParticulars = pvarParticulars
        End Set
    End Property

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal pvarAuto As Integer)
            mvarAuto = pvarAuto
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal pvarBranchCode As Integer)
            mvarBranchCode = pvarBranchCode
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal pvarTrnDate As Object)
            mvarTrnDate = pvarTrnDate
        End Set
    End Property

    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal pvarTrnType As Short)
            mvarTrnType = pvarTrnType
        End Set
    End Property

    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal pvarCrDr As Short)
            mvarCrDr = pvarCrDr
        End Set
    End Property

    Public Property RefAcNo() As Double
        Get
            RefAcNo = mvarRefAcNo
        End Get
        Set(ByVal pvarRefAcNo As Double)
            mvarRefAcNo = pvarRefAcNo
        End Set
    End Property

    Public Property VoucherNo() As Integer
        Get
            VoucherNo = mvarVoucherNo
        End Get
        Set(ByVal pvarVoucherNo As Integer)
            mvarVoucherNo = pvarVoucherNo
        End Set
    End Property

    Public Property TotalAmount() As Decimal
        Get
            TotalAmount = mvarTotalAmount
        End Get
        Set(ByVal pvarTotalAmount As Decimal)
            mvarTotalAmount = pvarTotalAmount
        End Set
    End Property

    Public Property BaseGlPlAc() As Double
        Get
            BaseGlPlAc = mvarBaseGlPlAc
        End Get
        Set(ByVal pvarBaseGlPlAc As Double)
            mvarBaseGlPlAc = pvarBaseGlPlAc
        End Set
    End Property

    Public Property ToGlPlAc() As Double
        Get
            ToGlPlAc = mvarToGlPlAc
        End Get
        Set(ByVal pvarToGlPlAc As Double)
            mvarToGlPlAc = pvarToGlPlAc
        End Set
    End Property

    Public Property TillDate() As Object
        Get
            TillDate = mvarTillDate
        End Get
        Set(ByVal pvarTillDate As Object)
            mvarTillDate = pvarTillDate
        End Set
    End Property

    Public Property CurrentAmount() As Decimal
        Get
            CurrentAmount = mvarCurrentAmount
        End Get
        Set(ByVal pvarCurrentAmount As Decimal)
            mvarCurrentAmount = pvarCurrentAmount
        End Set
    End Property

    Public Property TreatedOn() As Object
        Get
            TreatedOn = mvarTreatedOn
        End Get
        Set(ByVal pvarTreatedOn As Object)
            mvarTreatedOn = pvarTreatedOn
        End Set
    End Property

    Public Property AmortiseVoucherNo() As Integer
        Get
            AmortiseVoucherNo = mvarAmortiseVoucherNo
        End Get
        Set(ByVal pvarAmortiseVoucherNo As Integer)
            mvarAmortiseVoucherNo = pvarAmortiseVoucherNo
        End Set
    End Property

#End Region

    
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties: null numeric columns become 0, null text becomes
    ''' an empty string and null dates stay DBNull. With no rows, Rows(0) throws and the error is
    ''' rethrown wrapped, so callers check the row count first.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), System.DBNull.Value, .Rows(0)("TrnDate"))
                TrnType = IIf(IsDBNull(.Rows(0)("TrnType")), 0, .Rows(0)("TrnType"))
                CrDr = IIf(IsDBNull(.Rows(0)("CrDr")), 0, .Rows(0)("CrDr"))
                RefAcNo = IIf(IsDBNull(.Rows(0)("RefAcNo")), 0, .Rows(0)("RefAcNo"))
                VoucherNo = IIf(IsDBNull(.Rows(0)("VoucherNo")), 0, .Rows(0)("VoucherNo"))
                TotalAmount = IIf(IsDBNull(.Rows(0)("TotalAmount")), 0, .Rows(0)("TotalAmount"))
                BaseGlPlAc = IIf(IsDBNull(.Rows(0)("BaseGlPlAc")), 0, .Rows(0)("BaseGlPlAc"))
                ToGlPlAc = IIf(IsDBNull(.Rows(0)("ToGlPlAc")), 0, .Rows(0)("ToGlPlAc"))
                TillDate = IIf(IsDBNull(.Rows(0)("TillDate")), System.DBNull.Value, .Rows(0)("TillDate"))
                CurrentAmount = IIf(IsDBNull(.Rows(0)("CurrentAmount")), 0, .Rows(0)("CurrentAmount"))
                TreatedOn = IIf(IsDBNull(.Rows(0)("TreatedOn")), System.DBNull.Value, .Rows(0)("TreatedOn"))
                AmortiseVoucherNo = IIf(IsDBNull(.Rows(0)("AmortiseVoucherNo")), 0, .Rows(0)("AmortiseVoucherNo"))
                Particulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
                IsAmortised = IIf(IsDBNull(.Rows(0)("IsAmortised")), 0, .Rows(0)("IsAmortised"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties for an update: 0, an empty string and non-date values are all
    ''' written as DBNull, so a field can never be saved as a literal zero. Auto is not written, so
    ''' the row keeps the key it was read with.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                ' IsDate guards CDate, so an unset or DBNull date is stored as null instead of
                ' throwing.
                .Rows(0)("TrnDate") = IIf(IsDate(TrnDate), CDate(TrnDate), System.DBNull.Value)
                .Rows(0)("TrnType") = IIf(TrnType = 0, System.DBNull.Value, TrnType)
                .Rows(0)("CrDr") = IIf(CrDr = 0, System.DBNull.Value, CrDr)
                .Rows(0)("RefAcNo") = IIf(RefAcNo = 0, System.DBNull.Value, RefAcNo)
                .Rows(0)("VoucherNo") = IIf(VoucherNo = 0, System.DBNull.Value, VoucherNo)
                .Rows(0)("TotalAmount") = IIf(TotalAmount = 0, System.DBNull.Value, TotalAmount)
                .Rows(0)("BaseGlPlAc") = IIf(BaseGlPlAc = 0, System.DBNull.Value, BaseGlPlAc)
                .Rows(0)("ToGlPlAc") = IIf(ToGlPlAc = 0, System.DBNull.Value, ToGlPlAc)
                .Rows(0)("TillDate") = IIf(IsDate(TillDate), CDate(TillDate), System.DBNull.Value)
                .Rows(0)("CurrentAmount") = IIf(CurrentAmount = 0, System.DBNull.Value, CurrentAmount)
                .Rows(0)("TreatedOn") = IIf(IsDate(TreatedOn), CDate(TreatedOn), System.DBNull.Value)
                .Rows(0)("AmortiseVoucherNo") = IIf(AmortiseVoucherNo = 0, System.DBNull.Value, AmortiseVoucherNo)
                .Rows(0)("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
                .Rows(0)("IsAmortised") = IIf(IsAmortised = 0, System.DBNull.Value, IsAmortised)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for pAuto. Rows.Count is used as a Boolean, so
    ''' any row makes row 0 fill the properties and return True; with none the function returns its
    ''' default False, the properties keep their old values, and rsMain is still the new empty
    ''' table.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Short) As Boolean

        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dAmortiseIntChg
            rsMain = objData.GetRecord(pAuto, "")

            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If

            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Insert mode adds the split rows in front of whatever rsMain already holds; any other mode
    ''' overwrites row 0 from the properties. When InsertWithBreakUp fails, False is returned
    ''' without saving and the reason is in ErrorStr; otherwise the data layer's result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dAmortiseIntChg
            ' When nothing has been loaded, the table fetched by GetRecord(0) replaces the New
            ' DataTable just assigned; the later row writes address columns by name and need them
            ' present.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Call GetRecord(0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                If Not InsertWithBreakUp() Then Return False
            Else
                FillRs()
            End If
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' CDate throws if pForDate is not a date. The error is then wrapped by LANVOVEXError like every
    ''' other failure here.
    ''' </summary>
    Public Function GetListToAmortiseForDate(pForDate As Object) As DataTable
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dAmortiseIntChg
            Return objData.GetListToAmortiseForDate(CDate(pForDate))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAmortiseForDate", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Splits TotalAmount pro rata by days across TrnDate to TillDate, with the account's pattern
    ''' deciding the slice boundaries. Each slice becomes a new row whose TillDate is the slice end
    ''' and whose CurrentAmount is its share, with TreatedOn, AmortiseVoucherNo and IsAmortised left
    ''' null. TrnDate and TillDate must both hold dates, or CDate throws.
    ''' </summary>
    Private Function InsertWithBreakUp() As Boolean
        Try
            Dim bAmortiseAcNoPattern As New bAmortiseAcNoPattern
            Dim bBankParameters As New bBankParameters
            Dim CurrentAmount As Decimal
            Dim NextAmortiseDate As Object = Nothing
            Dim CurrentAmortiseDate As Object
            Dim AmortiseDate As Object
            Dim DaysDiff As Short, TotalDays As Short, NextPattern As Short
            Dim AmortiseMode As Byte, SlNo As Short
            Dim rowNew As DataRow
            ' Divisor for every slice. The per-day rate is worked out before multiplying, so a
            ' slice can differ from an exact share in the last decimal places. If TrnDate is not
            ' before TillDate, no slice passes its guard, so this is never used as a zero or
            ' negative divisor.
            TotalDays = DateDiff(DateInterval.Day, CDate(TrnDate), CDate(TillDate))
            ' Both lookups must succeed before any row is added; on failure the resource message
            ' is appended to ErrorStr and False is returned with rsMain untouched.
            If Not bBankParameters.GetRecord() Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0024")
                Return False
            End If
            If Not bAmortiseAcNoPattern.GetRecordByAcNo(BaseGlPlAc) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0025")
                Return False
            End If
            With rsMain
                ' PatternNo becomes a month step: 1, 3, 4 and 5 give steps of 1, 3, 6 and 12
                ' months, each with its own first boundary, while 0 means one slice for the whole
                ' span.
                AmortiseMode = bAmortiseAcNoPattern.PatternNo
                Select Case AmortiseMode
                    Case 0
                        'No Breakup
                    Case 1
                        AmortiseMode = 1
                        ' This builds the first day of the TrnDate month. Adding a month gives
                        ' the next month start, so 15/03 becomes 01/04.
                        NextAmortiseDate = DateSerial(Year(CDate(TrnDate)), Month(CDate(TrnDate)), 1)
                        NextAmortiseDate = DateAdd(DateInterval.Month, 1, CDate(NextAmortiseDate))
                    Case 3
                        AmortiseMode = 3
                        ' Patterns 3 to 5 take the first boundary from the bank's current period
                        ' end; later boundaries are that date plus whole multiples of the step.
                        NextAmortiseDate = bBankParameters.QuarterEndingDate
                    Case 4
                        AmortiseMode = 6
                        NextAmortiseDate = bBankParameters.HalfYearEndingDate
                    Case 5
                        AmortiseMode = 12
                        NextAmortiseDate = bBankParameters.YearEndDate
                End Select
            End With
            ' With no breakup, the first boundary is set one day past TillDate, so the loop is
            ' skipped and the closing block writes one row for every day; TotalAmount 660 over 66
            ' days gives a single row of 660.
            If AmortiseMode = 0 Then
                CurrentAmortiseDate = DateAdd(DateInterval.Day, 1, CDate(TillDate))
                AmortiseDate = CDate(TrnDate)
            Else
                CurrentAmortiseDate = CDate(NextAmortiseDate)
                AmortiseDate = CDate(TrnDate)
                SlNo = 1
                ' Each pass writes the slice from AmortiseDate up to the next boundary and then
                ' steps the boundary by AmortiseMode months. A bank period end that falls before
                ' TrnDate gives zero or negative days, so that slice is skipped and AmortiseDate
                ' stays where it is.
                Do While CDate(TillDate) > CDate(CurrentAmortiseDate)
                    NextPattern = DateDiff(DateInterval.Day, CDate(AmortiseDate), CDate(CurrentAmortiseDate))
                    If NextPattern > 0 Then
                        ' Example, pattern 1, TrnDate 15/03, TillDate 20/05, TotalAmount 660:
                        ' TotalDays is 66, so the first slice runs 17 days to 01/04 for 170 and
                        ' the second 30 days to 01/05 for 300. The closing block then adds 19 days
                        ' to 20/05 for 190, totalling 660.
                        CurrentAmount = (TotalAmount / TotalDays) * NextPattern
                        With rsMain
                            rowNew = .NewRow
                            ' Inserting at index 0 lets the fixed Rows(0) writes below fill the
                            ' new row, so the latest slice ends up first in the table.
                            .Rows.InsertAt(rowNew, 0)
                            .Rows(0)("BranchCode") = BranchCode
                            .Rows(0)("TrnDate") = CDate(TrnDate)
                            .Rows(0)("TrnType") = TrnType
                            .Rows(0)("CrDr") = CrDr
                            .Rows(0)("RefAcNo") = RefAcNo
                            .Rows(0)("VoucherNo") = VoucherNo
                            .Rows(0)("TotalAmount") = TotalAmount
                            .Rows(0)("BaseGlPlAc") = BaseGlPlAc
                            .Rows(0)("ToGlPlAc") = ToGlPlAc
                            .Rows(0)("TillDate") = CDate(CurrentAmortiseDate)
                            .Rows(0)("CurrentAmount") = CurrentAmount
                            .Rows(0)("TreatedOn") = System.DBNull.Value
                            .Rows(0)("AmortiseVoucherNo") = System.DBNull.Value
                            .Rows(0)("Particulars") = Particulars
                            .Rows(0)("IsAmortised") = System.DBNull.Value
                        End With
                    End If
                    If NextPattern > 0 Then AmortiseDate = CDate(CurrentAmortiseDate)
                    ' Each boundary is computed from the first one rather than from the previous
                    ' boundary, so month-end dates do not drift: from 31/03 with a 3-month step
                    ' DateAdd gives 30/06, 30/09 and 31/12, whereas stepping from 30/09 would land
                    ' on 30/12.
                    CurrentAmortiseDate = DateAdd(DateInterval.Month, AmortiseMode * SlNo, CDate(NextAmortiseDate))
                    SlNo = SlNo + 1
                Loop
            End If
            ' The first test always holds once the loop has ended. The second fails only when
            ' TrnDate is not before TillDate, and then no row is added at all while True is still
            ' returned.
            If CDate(CurrentAmortiseDate) >= CDate(TillDate) AndAlso CDate(AmortiseDate) < CDate(TillDate) Then
                NextPattern = DateDiff(DateInterval.Day, CDate(AmortiseDate), CDate(TillDate))
                CurrentAmount = (TotalAmount / TotalDays) * NextPattern
                With rsMain
                    rowNew = .NewRow
                    .Rows.InsertAt(rowNew, 0)
                    .Rows(0)("BranchCode") = BranchCode
                    .Rows(0)("TrnDate") = CDate(TrnDate)
                    .Rows(0)("TrnType") = TrnType
                    .Rows(0)("CrDr") = CrDr
                    .Rows(0)("RefAcNo") = RefAcNo
                    .Rows(0)("VoucherNo") = VoucherNo
                    .Rows(0)("TotalAmount") = TotalAmount
                    .Rows(0)("BaseGlPlAc") = BaseGlPlAc
                    .Rows(0)("ToGlPlAc") = ToGlPlAc
                    ' TillDate itself, not a boundary, ends this last slice, so the written slices
                    ' together cover exactly TotalDays days.
                    .Rows(0)("TillDate") = CDate(TillDate)
                    .Rows(0)("CurrentAmount") = CurrentAmount
                    .Rows(0)("TreatedOn") = System.DBNull.Value
                    .Rows(0)("AmortiseVoucherNo") = System.DBNull.Value
                    .Rows(0)("Particulars") = Particulars
                    .Rows(0)("IsAmortised") = System.DBNull.Value
                End With
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertWithBreakUp", gModuleName)
        End Try
    End Function

End Class
