' Business-layer class for fixed-deposit interest-rate patterns: it holds one pattern row in
' memory, with up to twelve tenure slabs (day and month bound, operator, regular and premature
' rate), loads and saves it through dFDInterestRate, and forwards rate lookups to that same data
' class. GetRecord puts the data-layer table in rsMain and copies its first row into the
' properties through FillProperties. InsertUpdateRecord writes the properties back through FillRs
' and sets the expiry of the row found by CheckRecord option 3 to the day before the new effective
' date. It then saves the row and records history. For an update, GetRecord must run first,
' because rsMain.Rows(0) supplies both the old values that RecordChanges compares and the row that
' FillRs overwrites. On load, nulls become 0, an empty string, DBNull or a zero date, and on save
' they become nulls again.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.dFDInterestRate
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Every method that works on the pattern row shares the instance fields rsMain, dr and the mvar
''' values, so one instance carries one pattern at a time.
''' </summary>
Public Class bFDInterestRate
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError in every Catch block, so wrapped exceptions carry the
    ''' class and the method where they arose.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDInterestRate"
    ''' <summary>
    ''' The slab arrays are sized 0..15, but FillProperties, FillRs and RecordChanges only read and
    ''' write indices 1 to 12 and leave index 0 and 13..15 untouched.
    ''' </summary>
    Dim mvarDays(15) As Short 'local copy
    Dim mvarMonths(15) As Short 'local copy
    Dim mvarOperator(15) As String 'local copy
    Dim mvarRegularRate(15) As Decimal 'local copy
    Dim mvarPrematureRate(15) As Decimal 'local copy
    Dim mvarAuto As Integer
    Dim mvarPatternNumber As Short 'local copy
    Dim mvarRatePenalPattern As Short 'local copy
    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value when the column is null; FillRs writes it back
    ''' unchanged.
    ''' </summary>
    Dim mvarEffectiveDate
    Dim mvarExpiryDate
    Dim mvarUpToLimit As Decimal 'local copy
    Dim mvarMainOperator As String 'local copy
    ''' <summary>
    ''' Object so it can hold DBNull; FillRs replaces a DBNull value with the head-office working
    ''' date.
    ''' </summary>
    Dim mvarCreatedOn
    ''' <summary>
    ''' Stored as Object but exposed through a Date property; #12:00:00 AM# stands for a null column
    ''' on load and save.
    ''' </summary>
    Dim mvarModifiedOn
    Dim mvarFlag As Integer 'local copy
    ''' <summary>
    ''' When 0, RecordChanges takes the next ChangeHistoryBatchID and keeps it here, so later
    ''' updates on the same instance log under that batch.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' RecordChanges sets this True on any difference it finds; nothing in this class resets it to
    ''' False.
    ''' </summary>
    Public bDataChanged As Boolean
    ''' <summary>
    ''' RecordChanges creates this if it is Nothing and clears it in its Finally block, so an
    ''' instance the caller assigns serves one call only.
    ''' </summary>
    Public objHist As bChangeHistory

    Dim mvarOpr As Integer
    ''' <summary>
    ''' Passed through CShort to every history call, so a value outside the Short range throws an
    ''' OverflowException.
    ''' </summary>
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Table returned by the data layer; row 0 is the pattern that FillProperties reads and
    ''' RecordChanges compares against.
    ''' </summary>
    Dim rsMain As New DataTable
    ''' <summary>
    ''' Row that FillRs writes into; InsertUpdateRecord points it at a new row or at rsMain.Rows(0)
    ''' before calling FillRs.
    ''' </summary>
    Dim dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property PatternNumber() As Short
        Get
            PatternNumber = mvarPatternNumber
        End Get
        Set(ByVal Value As Short)
            mvarPatternNumber = Value
        End Set
    End Property

    Public Property RatePenalPattern() As Short
        Get
            RatePenalPattern = mvarRatePenalPattern
        End Get
        Set(ByVal Value As Short)
            mvarRatePenalPattern = Value
        End Set
    End Property

    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property

    Public Property ExpiryDate() As Object
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarExpiryDate = Value
        End Set
    End Property

    Public Property UpToLimit() As Decimal
        Get
            UpToLimit = mvarUpToLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarUpToLimit = Value
        End Set
    End Property

    Public Property MainOperator() As String
        Get
            MainOperator = mvarMainOperator
        End Get
        Set(ByVal Value As String)
            mvarMainOperator = Value
        End Set
    End Property

    'Exposes the Days property for assigning and reading the array values
    Default Public Property Days(ByVal Index As Short) As Short
        Get
            ' Days is the default property, so Me(ctr) elsewhere in this class means Days(ctr);
            ' Index is not checked, so a value outside 0..15 throws IndexOutOfRangeException.
            Days = mvarDays(Index)
        End Get
        Set(ByVal Value As Short)
            mvarDays(Index) = Value
        End Set
    End Property

    Public Property Months(ByVal Index As Short) As Short
        Get
            Months = mvarMonths(Index)
        End Get
        Set(ByVal Value As Short)
            mvarMonths(Index) = Value
        End Set
    End Property

    Public Property Operator_Renamed(ByVal Index As Short) As String
        Get
            Operator_Renamed = mvarOperator(Index)
        End Get
        Set(ByVal Value As String)
            mvarOperator(Index) = Value
        End Set
    End Property

    Public Property RegularRate(ByVal Index As Short) As Decimal
        Get
            RegularRate = mvarRegularRate(Index)
        End Get
        Set(ByVal Value As Decimal)
            mvarRegularRate(Index) = Value
        End Set
    End Property

    Public Property PrematureRate(ByVal Index As Short) As Decimal
        Get
            PrematureRate = mvarPrematureRate(Index)
        End Get
        Set(ByVal Value As Decimal)
            mvarPrematureRate(Index) = Value
        End Set
    End Property

    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter converts the Object field to Date, and a field never assigned (Nothing) reads as
    ''' #12:00:00 AM#, the value FillRs treats as null.
    ''' </summary>
    Public Property ModifiedOn() As Date
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Date)
            mvarModifiedOn = Value
        End Set
    End Property

    Public Property Flag() As Integer
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Integer)
            mvarFlag = Value
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal value As Integer)
            mvarOpr = value
        End Set
    End Property

    ''' <summary>
    ''' Reads only Rows(0) of rsMain, so a table with no rows throws and the error is wrapped. IIf
    ''' evaluates both branches, but reading the column twice has no side effect.
    ''' </summary>
    Private Sub FillProperties()
        Dim ctr As Short
        Try

            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                PatternNumber = IIf(IsDBNull(.Rows(0)("PatternNumber")), 0, .Rows(0)("PatternNumber"))
                RatePenalPattern = IIf(IsDBNull(.Rows(0)("RatePenalPattern")), 0, .Rows(0)("RatePenalPattern"))
                EffectiveDate = IIf(IsDBNull(.Rows(0)("EffectiveDate")), DBNull.Value, .Rows(0)("EffectiveDate"))
                ExpiryDate = IIf(IsDBNull(.Rows(0)("ExpiryDate")), DBNull.Value, .Rows(0)("ExpiryDate"))
                UpToLimit = IIf(IsDBNull(.Rows(0)("UpToLimit")), 0, .Rows(0)("UpToLimit"))
                MainOperator = IIf(IsDBNull(.Rows(0)("Operator")), "", .Rows(0)("Operator"))

                ' Builds each column name by concatenation. For example, ctr = 3 reads Day3,
                ' Month3, operator3, RegularRate3 and PrematureRate3.
                For ctr = 1 To 12
                    Days(ctr) = IIf(IsDBNull(.Rows(0)("Day" & ctr)), 0, .Rows(0)("Day" & ctr))
                    Months(ctr) = IIf(IsDBNull(.Rows(0)("Month" & ctr)), 0, .Rows(0)("Month" & ctr))
                    Operator_Renamed(ctr) = IIf(IsDBNull(.Rows(0)("operator" & ctr)), "", .Rows(0)("operator" & ctr))
                    RegularRate(ctr) = IIf(IsDBNull(.Rows(0)("RegularRate" & ctr)), 0, .Rows(0)("RegularRate" & ctr))
                    PrematureRate(ctr) = IIf(IsDBNull(.Rows(0)("PrematureRate" & ctr)), 0, .Rows(0)("PrematureRate" & ctr))
                Next
                CreatedOn = IIf(IsDBNull(.Rows(0)("CreatedOn")), DBNull.Value, .Rows(0)("CreatedOn"))
                ModifiedOn = IIf(IsDBNull(.Rows(0)("ModifiedOn")), #12:00:00 AM#, .Rows(0)("ModifiedOn"))
                Flag = IIf(IsDBNull(.Rows(0)("Flag")), 0, .Rows(0)("Flag"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    'Map The recordset
    Private Sub FillRs()
        Dim ctr As Short
        Try
            ' Does the inverse of FillProperties: a 0 or an empty string is written as DBNull, so
            ' a column holding 0 is rewritten as null on save. Auto is not written here;
            ' InsertUpdateRecord sets it for inserts, and updates keep the value already in the
            ' row.
            dr("PatternNumber") = IIf(PatternNumber = 0, DBNull.Value, PatternNumber)
            dr("RatePenalPattern") = IIf(RatePenalPattern = 0, DBNull.Value, RatePenalPattern)
            ' Dates are copied as they are, so a DBNull loaded by FillProperties goes back as
            ' DBNull.
            dr("EffectiveDate") = EffectiveDate
            dr("ExpiryDate") = ExpiryDate
            dr("UpToLimit") = IIf(UpToLimit = 0, DBNull.Value, UpToLimit)
            dr("Operator") = IIf(MainOperator = "", DBNull.Value, MainOperator)

            For ctr = 1 To 12
                ' Me(ctr) reads the default Days property for this slab.
                dr("Day" & ctr) = IIf(Me(ctr) = 0, DBNull.Value, Me(ctr))
                dr("Month" & ctr) = IIf(Months(ctr) = 0, DBNull.Value, Months(ctr))
                dr("operator" & ctr) = IIf(Operator_Renamed(ctr) = "", DBNull.Value, Operator_Renamed(ctr))
                dr("RegularRate" & ctr) = IIf(RegularRate(ctr) = 0, DBNull.Value, RegularRate(ctr))
                dr("PrematureRate" & ctr) = IIf(PrematureRate(ctr) = 0, DBNull.Value, PrematureRate(ctr))
            Next ctr

            ' A row with no creation date gets the head-office working date, so CreatedOn is
            ' filled in when a new row is saved.
            If Not IsDBNull(CreatedOn) Then
                dr("CreatedOn") = CDate(CreatedOn)
            Else
                Dim vCreatedOn As Object = gWorkingDateOfHO()
                dr("CreatedOn") = CDate(vCreatedOn)
            End If

            ' The zero date set by FillProperties for a null ModifiedOn becomes null again, so the
            ' round trip keeps the column null.
            If ModifiedOn = #12:00:00 AM# Then dr("ModifiedOn") = DBNull.Value Else dr("ModifiedOn") = ModifiedOn
            dr("Flag") = IIf(Flag = 0, DBNull.Value, Flag)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the lookup finds a row. Otherwise rsMain is still replaced by the
    ''' empty result, the properties keep their earlier values, and the function returns False.
    ''' </summary>
    Public Function GetRecord(ByRef RecordNumber As Integer) As Boolean
        Dim objDFixed As New dFDInterestRate
        Try
            objDFixed = New dFDInterestRate
            rsMain = objDFixed.GetRecord(RecordNumber) 'alters rsMain also
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objDFixed = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pure delegation to the data layer. The ByRef arguments are passed on by reference, so any
    ''' change the data layer makes to them reaches the caller.
    ''' </summary>
    Public Function GetInterestRate(ByVal iPattern As Short, ByRef vDepDate As Date, _
    ByRef CrDepAmt As Decimal, ByRef iDays As Short, ByRef iMonth As Short, _
    Optional ByRef pblnGetPrematureRate As Boolean = False) As Decimal
        Dim objDFDIntRate As New dFDInterestRate
        Try
            objDFDIntRate = New dFDInterestRate
            GetInterestRate = 0
            GetInterestRate = objDFDIntRate.GetInterestRate(iPattern, vDepDate, CrDepAmt, iDays, iMonth, pblnGetPrematureRate)
            objDFDIntRate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestRate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' vDepDate goes through CDate, so a value that cannot convert to a date throws, and that error
    ''' is wrapped like any data-layer failure.
    ''' </summary>
    Public Function GetDailyDepositInterestRate(ByVal iPattern As Short, ByVal vDepDate As Object) As Single
        Dim objDFDIntRate As New dFDInterestRate
        Try
            objDFDIntRate = New dFDInterestRate
            GetDailyDepositInterestRate = 0
            GetDailyDepositInterestRate = objDFDIntRate.GetDailyDepositInterestRate(iPattern, CDate(vDepDate))
            objDFDIntRate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyDepositInterestRate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same delegation pattern; the deposit date is converted with CDate before the call.
    ''' </summary>
    Public Function GetMaxRateForOpenEndedFD(ByVal iPattern As Short, ByVal vDepDate As Object, _
    ByVal CrDepAmt As Decimal) As Single
        Dim objDFDIntRate As New dFDInterestRate
        Try
            objDFDIntRate = New dFDInterestRate
            GetMaxRateForOpenEndedFD = 0
            GetMaxRateForOpenEndedFD = objDFDIntRate.GetMaxRateForOpenEndedFD(iPattern, CDate(vDepDate), CrDepAmt)
            objDFDIntRate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxRateForOpenEndedFD", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates with pIntDate as an extra date argument; the other arguments pass by reference as
    ''' in GetInterestRate.
    ''' </summary>
    Public Function GetFloatIntRate(ByVal iPattern As Short, ByRef vDepDate As Date, _
ByRef CrDepAmt As Decimal, ByRef iDays As Short, ByRef iMonth As Short, ByVal pIntDate As Date) As Decimal
        Dim objDFDIntRate As New dFDInterestRate
        Try
            objDFDIntRate = New dFDInterestRate
            GetFloatIntRate = 0
            GetFloatIntRate = objDFDIntRate.GetFloatIntRate(iPattern, vDepDate, _
                CrDepAmt, iDays, iMonth, pIntDate)
            objDFDIntRate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFloatIntRate", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Returns the result of the final save of this record; the earlier save of the row found by
    ''' option 3 only affects that other row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim Success As Boolean
        Dim Success1 As Boolean
        Dim iAuto As Integer
        Dim objDFD As dFDInterestRate
        Dim objDrunNo As New dRunningNumbers
        Dim objRs As New DataTable
        Try
            objDFD = New dFDInterestRate
            objDrunNo = New dRunningNumbers
            ' Guard so the insert and update paths always have a table to work on.
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(iAuto) reloads rsMain from the data layer, so NewRow gets that table's
                ' columns. If a row with this number already exists, FillProperties would
                ' overwrite the properties the caller set.
                iAuto = objDFD.GetAutoNo()
                GetRecord(iAuto)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                dr("Auto") = iAuto
            Else
                ' Update needs the row loaded by an earlier GetRecord. RecordChanges must run
                ' before FillRs, because it reads the old values from this same row.
                dr = rsMain.Rows(0)
                RecordChanges()
            End If
            FillRs()

            ' Keeps the table holding dr while rsMain briefly holds the option-3 result, so it can
            ' be restored below.
            objRs = Me.rsMain
            Me.rsMain = objDFD.CheckRecord(3, EffectiveDate, PatternNumber, ExpiryDate, 0, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                ' Only the first row found is changed. For example, an EffectiveDate of 01-Apr
                ' gives that row an ExpiryDate of 31-Mar, so its period ends the day before this
                ' one starts.
                rsMain.Rows(0)("ExpiryDate") = DateAdd(DateInterval.Day, -1, EffectiveDate)
                If objDFD.InsertUpdateRecord(rsMain) Then
                    Success = True
                End If
            End If
            'to insert first pattern rate defaultly
            If Not Me.CheckRequest(4, PatternNumber, EffectiveDate, #12:00:00 AM#, 0, Nothing) Then
                ' Success is set from the option-4 lookup alone, replacing any value from the save
                ' above.
                Success = True
            Else
                Success = False
            End If
            ' After restoring the table, FillProperties reloads the properties from the row that
            ' FillRs just wrote, so they now match what will be stored, including Auto.
            rsMain = objRs
            FillProperties()
            ' When the option-4 check finds no row, the row being saved is the pattern in force and
            ' stays open: it gets the last date a datetime holds instead of the ExpiryDate property.
            If Success = True Then rsMain.Rows(0)("ExpiryDate") = "31-Dec-9999"
            ' Saves this record; the second FillProperties call copies the stored values, such as
            ' the open-ended expiry, back into the properties.
            Success1 = objDFD.InsertUpdateRecord(rsMain)
            FillProperties()
            ' Only an insert logs a single "New Pattern" entry here; updates are logged field by
            ' field by RecordChanges.
            If UpdateMode = DataUpdateEnum.Insert Then
                'new pattern
                ADDChangeHistory(9999, "FDInterestRate", "Auto", CStr(Me.Auto_Renamed), "New Pattern " & CStr(Me.Auto_Renamed) & "-" & CStr(PatternNumber), Me.Auto_Renamed, 0, _
               Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), Me.Auto_Renamed, 0.0#, Nothing, Nothing, 0)
            End If
            objDFD = Nothing
            InsertUpdateRecord = Success1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data-layer table as it is.
    ''' </summary>
    Public Function GetUserDefinedList(Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim objDFD As New dFDInterestRate
        Dim vOrderBy As String = ""
        Try
            GetUserDefinedList = objDFD.GetUserDefinedList()
            objDFD = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserDefinedList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the chosen lookup finds at least one row. Opt 1 and 4 ignore ExpDt and
    ''' auto, Opt 2 uses both, and any other Opt leaves dt1 as the empty new table, so the result is
    ''' False.
    ''' </summary>
    Public Function CheckRequest(ByVal Opt As Short, ByVal PAttNo As Integer, ByVal EffDt As Date, Optional ByVal ExpDt As Date = #12:00:00 AM#, Optional ByVal [auto] As Integer = 0, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objDFD As New dFDInterestRate
        Dim dt1 As New DataTable
        Try
            objDFD = New dFDInterestRate
            If Opt = 1 Then
                dt1 = objDFD.CheckRecord(Opt, EffDt, PAttNo, #12:00:00 AM#, 0, "", Nothing)
            ElseIf Opt = 2 Then
                dt1 = objDFD.CheckRecord(Opt, EffDt, PAttNo, ExpDt, [auto], "", Nothing)
            ElseIf Opt = 4 Then
                dt1 = objDFD.CheckRecord(Opt, EffDt, PAttNo, #12:00:00 AM#, 0, "", Nothing)
            End If

            If dt1.Rows.Count <> 0 Then
                CheckRequest = True
                Exit Function
            End If
            dt1 = Nothing
            objDFD = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRequest", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing instead of an empty table when no pattern is found, so callers must test for
    ''' Nothing before reading rows.
    ''' </summary>
    Public Function GetCurrentPatternList() As DataTable
        Dim objDFD As dFDInterestRate
        Dim dt As New DataTable
        Try
            objDFD = New dFDInterestRate
            dt = objDFD.GetCurrentPatternList()
            If dt.Rows.Count = 0 Then Return Nothing
            GetCurrentPatternList = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentPatternList", g_modName)
        Finally
            dt = Nothing
            objDFD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds one segment per slab, each as "from^to^regular^premature", and appends "|" after
    ''' every slab. For example, Day1 = 45 at 5.5/4.5, then Month2 = 6 at 6/5, gives "0 Days^45
    ''' Days^5.50^4.50|46 Days ^6 Month ^6.00^5.00|".
    ''' </summary>
    Public Function GetRateListByAuto(ByVal lngAuto As Integer) As String
        Dim objDFD As New dFDInterestRate
        Dim dt As New DataTable
        Dim dynFields As String
        Dim strString As String = ""
        Dim i As Short
        Try
            objDFD = New dFDInterestRate
            dt = objDFD.GetRateListByAuto(lngAuto)
            If dt.Rows.Count <> 0 Then
                For i = 1 To 12
                    dynFields = "Day" & i
                    Dim dynFields1 As String = "Month" & i
                    ' A slab is listed when its day or its month bound is non-zero; otherwise only
                    ' its "|" separator is added.
                    If dt.Rows(0).Item(dynFields) <> 0 Or dt.Rows(0).Item(dynFields1) <> 0 Then

                        If i = 1 Then
                            ' The first slab always starts at 0 days.
                            strString = strString & "0 Days" & "^"
                        Else
                            ' Subtraction binds before concatenation, so for i = 2 this builds
                            ' "Day1" and "Month1", the previous slab's bounds.
                            dynFields = "Day" & i - 1
                            dynFields1 = "Month" & i - 1

                            If dt.Rows(0).Item(dynFields1) <> 0 Then
                                strString = strString & dt.Rows(0).Item(dynFields1) & " Month " & "-"
                            End If

                            If dt.Rows(0).Item(dynFields) <> 0 Then
                                ' The lower bound is one day past the previous slab's day bound,
                                ' and + binds tighter than &, so 45 gives "46 Days ".
                                strString = strString & dt.Rows(0).Item(dynFields) + 1 & " Days" & " "
                            Else
                                ' When the previous slab has only a month bound, the range starts
                                ' one day after it. For example, Month1 = 6 gives "6 Month - 1 Day
                                ' ".
                                strString = strString & " " & "1 Day" & " "
                            End If
                            strString = strString & "^"
                        End If
                        dynFields = "Day" & i
                        dynFields1 = "Month" & i
                        If dt.Rows(0).Item(dynFields1) <> 0 Then
                            strString = strString & dt.Rows(0).Item(dynFields1) & " Month "
                        End If
                        If dt.Rows(0).Item(dynFields) <> 0 Then
                            strString = strString & dt.Rows(0).Item(dynFields) & " Days"
                        End If
                        strString = strString & "^"
                        ' Rates are formatted to two decimals, so 7.5 becomes "7.50".
                        strString = strString & VB6.Format(dt.Rows(0).Item("Regularrate" & i), "0.00") & "^"
                        strString = strString & VB6.Format(dt.Rows(0).Item("PrematureRate" & i), "0.00")
                    End If
                    ' Added for all twelve slabs, so a found row always gives twelve
                    ' "|"-terminated segments, empty ones for unused slabs; no row gives an empty
                    ' string.
                    strString = strString & "|"
                Next
            End If
            GetRateListByAuto = strString
            dt = Nothing
            objDFD = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateListByAuto", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes pWorkingDate to the data layer without converting it.
    ''' </summary>
    Public Function GetRateListByPatternNo(ByVal pPatternNo As Integer, ByVal pWorkingDate As Object) As DataTable
        Dim objDFD As New dFDInterestRate
        GetRateListByPatternNo = Nothing
        Try
            objDFD = New dFDInterestRate
            GetRateListByPatternNo = objDFD.GetRateListByPatternNo(pPatternNo, pWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateListByPatternNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares the stored values in rsMain.Rows(0) with the current properties and adds one
    ''' history entry per difference, all under batch iBatchID with the same working date and
    ''' operator.
    ''' </summary>
    Private Sub RecordChanges()
        Dim lngOldAuto As Integer
        Dim vOldCreatedOn As Object
        Dim vOldModifiedOn As Object
        Dim iOldFlag As Integer
        Dim objRunNo As bRunningNumbers
        Dim vWorkingDate As Object
        Dim iOldPatternNumber As Short
        Dim iOldRatePenalPattern As Short
        Dim vOldEffectiveDate As Object
        Dim vOldExpiryDate As Object
        Dim iOldUpToLimit As Decimal
        Dim strOldOperator As String
        Dim iOldDays(15) As Short
        Dim iOldMonths(15) As Short
        Dim strOldOperators(15) As String
        Dim iOldRegularRate(15) As Decimal
        Dim iOldPrematureRate(15) As Decimal
        Dim ctr As Short
        Const OprnName As Short = 9999
        Try
            With rsMain
                ' Allocates a batch number only once per instance, so several updates on the same
                ' instance share one batch.
                If iBatchID = 0 Then
                    objRunNo = New bRunningNumbers
                    iBatchID = objRunNo.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                End If

                If objHist Is Nothing Then objHist = New bChangeHistory

                ' Working date for the 9999 operation code, stamped on every entry this method
                ' adds.
                vWorkingDate = FetchWorkingDate(OprnName)
                ' Applies the same null mapping as FillProperties, so a null column and a 0 or
                ' empty property compare equal and are not logged.
                lngOldAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                iOldPatternNumber = IIf(IsDBNull(.Rows(0).Item("PatternNumber")), 0, .Rows(0).Item("PatternNumber"))
                iOldRatePenalPattern = IIf(IsDBNull(.Rows(0).Item("RatePenalPattern")), 0, .Rows(0).Item("RatePenalPattern"))
                vOldEffectiveDate = IIf(IsDBNull(.Rows(0).Item("EffectiveDate")), DBNull.Value, .Rows(0).Item("EffectiveDate"))
                vOldExpiryDate = IIf(IsDBNull(.Rows(0).Item("ExpiryDate")), DBNull.Value, .Rows(0).Item("ExpiryDate"))
                iOldUpToLimit = IIf(IsDBNull(.Rows(0).Item("UpToLimit")), 0, .Rows(0).Item("UpToLimit"))
                strOldOperator = IIf(IsDBNull(.Rows(0).Item("Operator")), "", .Rows(0).Item("Operator"))

                For ctr = 1 To 12
                    iOldDays(ctr) = IIf(IsDBNull(.Rows(0).Item("Day" & ctr)), 0, .Rows(0).Item("Day" & ctr))
                    iOldMonths(ctr) = IIf(IsDBNull(.Rows(0).Item("Month" & ctr)), 0, .Rows(0).Item("Month" & ctr))
                    strOldOperators(ctr) = IIf(IsDBNull(.Rows(0).Item("operator" & ctr)), "", .Rows(0).Item("operator" & ctr))
                    iOldRegularRate(ctr) = IIf(IsDBNull(.Rows(0).Item("RegularRate" & ctr)), 0, .Rows(0).Item("RegularRate" & ctr))
                    iOldPrematureRate(ctr) = IIf(IsDBNull(.Rows(0).Item("PrematureRate" & ctr)), 0, .Rows(0).Item("PrematureRate" & ctr))
                Next

                vOldCreatedOn = IIf(IsDBNull(.Rows(0).Item("CreatedOn")), DBNull.Value, .Rows(0).Item("CreatedOn"))
                vOldModifiedOn = IIf(IsDBNull(.Rows(0).Item("ModifiedOn")), #12:00:00 AM#, .Rows(0).Item("ModifiedOn"))
                iOldFlag = IIf(IsDBNull(.Rows(0).Item("Flag")), 0, .Rows(0).Item("Flag"))

                If lngOldAuto <> Me.Auto_Renamed Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "Auto", CStr(lngOldAuto), _
                    "Old Auto : " & CStr(lngOldAuto), CStr(Me.Auto_Renamed), _
                    "New Auto : " & CStr(Me.Auto_Renamed), Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                If iOldPatternNumber <> PatternNumber Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "PatternNumber", iOldPatternNumber & "", _
                    "Old PatternNumber : " & iOldPatternNumber & "", PatternNumber & "", _
                    "New PatternNumber : " & PatternNumber & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                ' Compares as text after appending "", which gives the same result as a numeric
                ' comparison for these Short values.
                If iOldRatePenalPattern & "" <> RatePenalPattern & "" Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "RatePenalPattern", iOldRatePenalPattern & "", _
                    "Old RatePenalPattern : " & iOldRatePenalPattern & "", RatePenalPattern & "", _
                    "New RatePenalPattern : " & RatePenalPattern & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                ' Appending "" turns DBNull into "", so two null dates compare equal, and dates
                ' are otherwise compared by their string form.
                If vOldEffectiveDate & "" <> EffectiveDate() & "" Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "EffectiveDate", vOldEffectiveDate & "", _
                    "Old Effective Date : " & vOldEffectiveDate & "", EffectiveDate() & "", _
                    "New Effective Date : " & EffectiveDate() & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                If vOldExpiryDate & "" <> ExpiryDate() & "" Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "ExpiryDate", vOldExpiryDate & "", _
                    "Old ExpiryDate : " & vOldExpiryDate & "", ExpiryDate() & "", _
                    "New ExpiryDate : " & ExpiryDate() & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                If iOldUpToLimit <> UpToLimit() Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "UpToLimit", iOldUpToLimit & "", _
                    "Old UpToLimit : " & iOldUpToLimit & "", UpToLimit() & "", _
                    "New UpToLimit : " & UpToLimit() & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                If strOldOperator <> MainOperator Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "Operator", strOldOperator & "", _
                    "Old Operator : " & strOldOperator & "", MainOperator & "", _
                    "New Operator : " & MainOperator & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                For ctr = 1 To 12
                    ' Me(ctr) is the default Days property, compared with the stored Day column
                    ' for this slab.
                    If iOldDays(ctr) <> Me(ctr) Then
                        bDataChanged = True
                        objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "Day" & ctr, iOldDays(ctr) & "", _
                        "Old Day" & ctr & " " & iOldDays(ctr) & "", Me(ctr) & "", _
                        "New Day" & ctr & " " & Me(ctr) & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                    End If

                    If iOldMonths(ctr) <> Months(ctr) Then
                        bDataChanged = True
                        objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "Month" & ctr, iOldMonths(ctr) & "", _
                        "Old Month" & ctr & " " & iOldMonths(ctr) & "", Months(ctr) & "", _
                        "New Month" & ctr & " " & Months(ctr) & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                    End If

                    If strOldOperators(ctr) <> Operator_Renamed(ctr) Then
                        bDataChanged = True
                        objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "Operator" & ctr, strOldOperators(ctr) & "", _
                        "Old Operator" & ctr & " " & strOldOperators(ctr) & "", Operator_Renamed(ctr) & "", _
                        "New Operator" & ctr & " " & Operator_Renamed(ctr) & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                    End If

                    If iOldRegularRate(ctr) <> RegularRate(ctr) Then
                        bDataChanged = True
                        objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "RegularRate" & ctr, iOldRegularRate(ctr) & "", _
                        "Old RegularRate" & ctr & " " & iOldRegularRate(ctr) & "", RegularRate(ctr) & "", _
                        "New RegularRate" & ctr & " " & RegularRate(ctr) & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                    End If

                    If iOldPrematureRate(ctr) <> PrematureRate(ctr) Then
                        bDataChanged = True
                        objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "PrematureRate" & ctr, iOldPrematureRate(ctr) & "", _
                        "Old PrematureRate" & ctr & " " & iOldPrematureRate(ctr) & "", PrematureRate(ctr) & "", _
                        "New PrematureRate" & ctr & " " & PrematureRate(ctr) & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                    End If
                Next

                If vOldCreatedOn & "" <> CreatedOn & "" Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "CreatedOn", vOldCreatedOn & "", _
                    "Old CreatedOn : " & vOldCreatedOn & "", CreatedOn & "", _
                    "New CreatedOn : " & CreatedOn & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                If vOldModifiedOn & "" <> ModifiedOn & "" Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "ModifiedOn", vOldModifiedOn & "", _
                    "Old ModifiedOn : " & vOldModifiedOn & "", ModifiedOn & "", _
                    "New ModifiedOn : " & ModifiedOn & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If

                If iOldFlag <> Me.Flag Then
                    bDataChanged = True
                    objHist.AddChanges(OprnName, iBatchID, "FDInterestRate", "Flag", iOldFlag & "", _
                    "Old Flag : " & iOldFlag & "", Flag & "", _
                    "New Flag : " & Flag & "", Me.Auto_Renamed, 0, vWorkingDate, Me.Opr, Me.Opr, 1, CShort(Me.CorrectedNode), DBNull.Value, Me.Auto_Renamed, 0.0#, Nothing, Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            ' Clears objHist on every exit, but iBatchID is kept, so the next call creates a new
            ' history object within the same batch.
            objHist = Nothing
            objRunNo = Nothing
        End Try
    End Sub
End Class
