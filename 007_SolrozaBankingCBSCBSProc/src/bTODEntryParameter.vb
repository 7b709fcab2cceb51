' Holds the TOD parameters for one account type as typed properties and moves them between those
' properties and a DataTable obtained from CBSData.dTODEntryParameter. GetRecord loads the table,
' and when it has a row, FillProperties copies row 0 into the properties, which can then be
' changed and saved with InsertUpdateRecord. That method loads the table first if it is not
' already held. It then either adds a row for an insert or logs each changed field through
' RecordChanges for an update, and FillRs copies the properties back into row 0 before the table
' goes to the data layer. The DataTable in rsMain is the state these methods share, and Dispose
' clears and releases it, while Option Strict Off lets IIf and DataRow values be assigned to the
' typed properties by implicit conversion.
Option Strict Off
Option Explicit On

Imports System
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bTODEntryParameter
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Module name passed to LANVOVEXError, so rethrown errors show which class they came from.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTODEntryParameter"
    ''' <summary>
    ''' Backing fields for the public properties below. FillProperties and FillRs move them to and
    ''' from the same-named columns of row 0, with the columns ACBASETYPE and ACTYPE used for the
    ''' two account-type fields.
    ''' </summary>
    Private mvarTODAllowedUpToTotLimit As Decimal
    Private mvarTotalLimitPer As Integer
    Private mAcType As Short
    Private mBaseType As Short
    Private mvarMaxTodAllowedInMonth As Integer
    Private mAutoNo As Short
    Private mvarMidDays As Integer
    Private mvarMaxDays As Integer
    Private mvarPeriodBtwTwoTOD As Integer
    Private mvarTODNotallowedFromMth As Integer
    Private mvarTODNotAllowedToMth As Integer
    Private mvarPeriodAfterAcOpen As Integer

    Private mvarToddaysUpto As Short
    Private mvarTodDaysAbove As Short
    Private mvarTODrateUPto As Decimal
    Private mvarTODRateAbove As Decimal

    ''' <summary>
    ''' Not loaded from the table, so it holds whatever the caller assigned, or 0 by default.
    ''' RecordChanges writes it into every change-history entry it adds.
    ''' </summary>
    Public Operator_Renamed As Integer
    ''' <summary>
    ''' Set by the first Dispose call so that later calls skip the release steps.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' The table returned by the data layer's GetRecord. FillProperties, FillRs, RecordChanges and
    ''' InsertUpdateRecord all read or write its row 0, and it stays Nothing until GetRecord runs or
    ''' after Dispose.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Reference to row 0 of rsMain set by FillRs; writes through it change the table itself, which
    ''' is what InsertUpdateRecord hands to the data layer.
    ''' </summary>
    Private dr As DataRow
    Public Property TODAllowedUpToTotLimit() As Decimal
        Get
            TODAllowedUpToTotLimit = mvarTODAllowedUpToTotLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarTODAllowedUpToTotLimit = Value
        End Set
    End Property
    Public Property TotalLimitPer() As Integer
        Get
            TotalLimitPer = mvarTotalLimitPer
        End Get
        Set(ByVal Value As Integer)
            mvarTotalLimitPer = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in the ACBASETYPE column and compared by RecordChanges like the other fields.
    ''' </summary>
    Public Property AcBaseType() As Short
        Get
            AcBaseType = mBaseType
        End Get
        Set(ByVal Value As Short)
            mBaseType = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in the ACTYPE column. InsertUpdateRecord uses it as the key when it has to load the
    ''' table, and RecordChanges passes the backing field with every history entry instead of
    ''' comparing it.
    ''' </summary>
    Public Property AcType() As Short
        Get
            AcType = mAcType
        End Get
        Set(ByVal Value As Short)
            mAcType = Value
        End Set
    End Property
    Public Property MaxTodAllowedInMonth() As Integer
        Get
            MaxTodAllowedInMonth = mvarMaxTodAllowedInMonth
        End Get
        Set(ByVal Value As Integer)
            mvarMaxTodAllowedInMonth = Value
        End Set
    End Property
    Public Property AutoNo() As Short
        Get
            AutoNo = mAutoNo
        End Get
        Set(ByVal Value As Short)
            mAutoNo = Value
        End Set
    End Property
    Public Property MidDays() As Integer
        Get
            MidDays = mvarMidDays
        End Get
        Set(ByVal Value As Integer)
            mvarMidDays = Value
        End Set
    End Property
    Public Property MaxDays() As Integer
        Get
            MaxDays = mvarMaxDays
        End Get
        Set(ByVal Value As Integer)
            mvarMaxDays = Value
        End Set
    End Property
    Public Property PeriodBtwTwoTOD() As Integer
        Get
            PeriodBtwTwoTOD = mvarPeriodBtwTwoTOD
        End Get
        Set(ByVal Value As Integer)
            mvarPeriodBtwTwoTOD = Value
        End Set
    End Property
    Public Property TODNotallowedFromMth() As Integer
        Get
            TODNotallowedFromMth = mvarTODNotallowedFromMth
        End Get
        Set(ByVal Value As Integer)
            mvarTODNotallowedFromMth = Value
        End Set
    End Property
    Public Property TODNotAllowedToMth() As Integer
        Get
            TODNotAllowedToMth = mvarTODNotAllowedToMth
        End Get
        Set(ByVal Value As Integer)
            mvarTODNotAllowedToMth = Value
        End Set
    End Property
    Public Property PeriodAfterAcOpen() As Integer
        Get
            PeriodAfterAcOpen = mvarPeriodAfterAcOpen
        End Get
        Set(ByVal Value As Integer)
            mvarPeriodAfterAcOpen = Value
        End Set
    End Property
    Public Property ToddaysUpto() As Short
        Get
            ToddaysUpto = mvarToddaysUpto
        End Get
        Set(ByVal Value As Short)
            mvarToddaysUpto = Value
        End Set
    End Property
    Public Property TODrateUPto() As Short
        Get
            TODrateUPto = mvarTODrateUPto
        End Get
        Set(ByVal Value As Short)
            mvarTODrateUPto = Value
        End Set
    End Property
    Public Property TodDaysAbove() As Decimal
        Get
            TodDaysAbove = mvarTodDaysAbove
        End Get
        Set(ByVal Value As Decimal)
            mvarTodDaysAbove = Value
        End Set
    End Property
    Public Property TODRateAbove() As Decimal
        Get
            TODRateAbove = mvarTODRateAbove
        End Get
        Set(ByVal Value As Decimal)
            mvarTODRateAbove = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties and turns NULL columns into 0. Values are
    ''' converted implicitly under Option Strict Off, so a stored value outside a property's
    ''' type range, such as above 32767 for a Short, raises an error that is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()

        Try

            ' Each line reads one column of row 0 and substitutes 0 for NULL: a stored MidDays of
            ' 15 sets MidDays to 15, and a NULL MidDays sets it to 0. IIf evaluates both branches,
            ' so the column is read twice either way. GetRecord calls this only after checking
            ' that the table has a row.
            AutoNo = IIf(IsDBNull(rsMain.Rows(0)("AutoNo")), 0, rsMain.Rows(0)("AutoNo"))
            TODAllowedUpToTotLimit = IIf(IsDBNull(rsMain.Rows(0)("TODAllowedUpToTotLimit")), 0, rsMain.Rows(0)("TODAllowedUpToTotLimit"))
            TotalLimitPer = IIf(IsDBNull(rsMain.Rows(0)("TotalLimitPer")), 0, rsMain.Rows(0)("TotalLimitPer"))
            MaxTodAllowedInMonth = IIf(IsDBNull(rsMain.Rows(0)("MaxTodAllowedInMonth")), 0, rsMain.Rows(0)("MaxTodAllowedInMonth"))
            AcBaseType = IIf(IsDBNull(rsMain.Rows(0)("ACBASETYPE")), 0, rsMain.Rows(0)("ACBASETYPE"))
            AcType = IIf(IsDBNull(rsMain.Rows(0)("ACTYPE")), 0, rsMain.Rows(0)("ACTYPE"))
            MidDays = IIf(IsDBNull(rsMain.Rows(0)("MidDays")), 0, rsMain.Rows(0)("MidDays"))
            MaxDays = IIf(IsDBNull(rsMain.Rows(0)("MaxDays")), 0, rsMain.Rows(0)("MaxDays"))
            PeriodBtwTwoTOD = IIf(IsDBNull(rsMain.Rows(0)("PeriodBtwTwoTOD")), 0, rsMain.Rows(0)("PeriodBtwTwoTOD"))
            TODNotallowedFromMth = IIf(IsDBNull(rsMain.Rows(0)("TODNotallowedFromMth")), 0, rsMain.Rows(0)("TODNotallowedFromMth"))
            TODNotAllowedToMth = IIf(IsDBNull(rsMain.Rows(0)("TODNotAllowedToMth")), 0, rsMain.Rows(0)("TODNotAllowedToMth"))
            PeriodAfterAcOpen = IIf(IsDBNull(rsMain.Rows(0)("PeriodAfterAcOpen")), 0, rsMain.Rows(0)("PeriodAfterAcOpen"))

            ToddaysUpto = IIf(IsDBNull(rsMain.Rows(0)("ToddaysUpto")), 0, rsMain.Rows(0)("ToddaysUpto"))
            TODrateUPto = IIf(IsDBNull(rsMain.Rows(0)("TODrateUPto")), 0, rsMain.Rows(0)("TODrateUPto"))
            TodDaysAbove = IIf(IsDBNull(rsMain.Rows(0)("TodDaysAbove")), 0, rsMain.Rows(0)("TodDaysAbove"))
            TODRateAbove = IIf(IsDBNull(rsMain.Rows(0)("TODRateAbove")), 0, rsMain.Rows(0)("TODRateAbove"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies every property into the same-named column of row 0, including ACTYPE, which
    ''' RecordChanges does not compare. It always targets Rows(0); when GetRecord returned an empty
    ''' table, the row InsertUpdateRecord has just added for an insert is that row 0. With no rows
    ''' at all, the Rows(0) read throws and is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()

        Try
            ' Values assigned through dr are converted to each column's type by the DataRow, and a
            ' value that cannot be converted raises an error that the Catch rethrows.
            dr = rsMain.Rows(0)

            dr("AutoNo") = AutoNo
            dr("TODAllowedUpToTotLimit") = TODAllowedUpToTotLimit
            dr("TotalLimitPer") = TotalLimitPer
            dr("MaxTodAllowedInMonth") = MaxTodAllowedInMonth
            dr("ACBASETYPE") = AcBaseType
            dr("ACTYPE") = AcType


            dr("MidDays") = MidDays
            dr("MaxDays") = MaxDays
            dr("PeriodBtwTwoTOD") = PeriodBtwTwoTOD
            dr("TODNotallowedFromMth") = TODNotallowedFromMth
            dr("TODNotAllowedToMth") = TODNotAllowedToMth
            dr("PeriodAfterAcOpen") = PeriodAfterAcOpen
            dr("ToddaysUpto") = ToddaysUpto
            dr("TODrateUPto") = TODrateUPto
            dr("TodDaysAbove") = TodDaysAbove
            dr("TODRateAbove") = TODRateAbove
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the property values to the stored record for the account type. Errors from any
    ''' step are rethrown through LANVOVEXError with this method's name.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim Ret As Boolean
        ' A new data-layer object is created on each call, and only its InsertUpdateRecord is used
        ' here.
        Dim dtODB As New CBSData.dTODEntryParameter
        Try
            ' Loads the table only if nothing is held yet, keyed by the current AcType. If a row
            ' is found, GetRecord runs FillProperties, which copies the stored values over the
            ' current properties before FillRs writes them back.
            If rsMain Is Nothing Then GetRecord(AcType)
            ' An insert appends a new row from NewRow. An update first runs RecordChanges while
            ' row 0 still holds the stored values.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow)
            Else
                'changes in record start here
                RecordChanges()
            End If
            ' Must come after RecordChanges. Once FillRs overwrites row 0 with the property
            ' values, the stored values and properties would match and no history would be
            ' written.
            FillRs()
            ' The data layer's Boolean result becomes this method's return value unchanged.
            Ret = dtODB.InsertUpdateRecord(rsMain)
            If Ret Then
            End If
            InsertUpdateRecord = Ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Writes one change-history entry for each field whose stored value in row 0 differs from
    ''' the current property value. It assumes rsMain holds at least one row; with an empty
    ''' table the Rows(0) read throws and is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub RecordChanges()
        Dim IsModified As Boolean   'added for change history tracking
        ' One batch number shared by every history entry written in this call, so the changes from
        ' one save can be grouped.
        Dim TransNo As Integer
        Dim WorkingDate As Object
        Dim intE As Integer
        Dim intF As Integer
        Dim intFF As Short
        Dim intH As Integer
        Dim decH As Decimal
        Dim intI As Integer
        Dim intII As Integer
        Dim decJ As Decimal
        Dim intL As Short
        Dim intM As Integer
        Dim intN As Integer
        Dim intO As Integer
        Dim decP As Decimal
        Dim intR As Short
        Dim intD As Short
        Dim ch As Short
        Try
            'start change tracking code
            ch = 1
            ' The same 9999 is also the first argument of every AddChanges call below. WorkingDate
            ' is fetched once and stamped on each entry.
            WorkingDate = FetchWorkingDate(9999)
            ' Requested once before any comparison, even when no field turns out to differ.
            TransNo = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            ' Stored values are read with the same NULL-to-0 rule as FillProperties, so a NULL
            ' column and a property of 0 compare equal and log nothing. ACTYPE is not read here.
            With rsMain
                'fetch existing data
                intR = IIf(IsDBNull(rsMain.Rows(0)("AutoNo")), 0, rsMain.Rows(0)("AutoNo"))
                decJ = IIf(IsDBNull(rsMain.Rows(0)("TODAllowedUpToTotLimit")), 0, rsMain.Rows(0)("TODAllowedUpToTotLimit"))
                intO = IIf(IsDBNull(rsMain.Rows(0)("TotalLimitPer")), 0, rsMain.Rows(0)("TotalLimitPer"))
                intH = IIf(IsDBNull(rsMain.Rows(0)("MaxTodAllowedInMonth")), 0, rsMain.Rows(0)("MaxTodAllowedInMonth"))
                intFF = IIf(IsDBNull(rsMain.Rows(0)("ACBASETYPE")), 0, rsMain.Rows(0)("ACBASETYPE"))
                intE = IIf(IsDBNull(rsMain.Rows(0)("MidDays")), 0, rsMain.Rows(0)("MidDays"))
                intN = IIf(IsDBNull(rsMain.Rows(0)("MaxDays")), 0, rsMain.Rows(0)("MaxDays"))
                intM = IIf(IsDBNull(rsMain.Rows(0)("PeriodBtwTwoTOD")), 0, rsMain.Rows(0)("PeriodBtwTwoTOD"))
                intI = IIf(IsDBNull(rsMain.Rows(0)("TODNotallowedFromMth")), 0, rsMain.Rows(0)("TODNotallowedFromMth"))
                intII = IIf(IsDBNull(rsMain.Rows(0)("TODNotAllowedToMth")), 0, rsMain.Rows(0)("TODNotAllowedToMth"))
                intF = IIf(IsDBNull(rsMain.Rows(0)("PeriodAfterAcOpen")), 0, rsMain.Rows(0)("PeriodAfterAcOpen"))
                intL = IIf(IsDBNull(rsMain.Rows(0)("ToddaysUpto")), 0, rsMain.Rows(0)("ToddaysUpto"))
                decH = IIf(IsDBNull(rsMain.Rows(0)("TODrateUPto")), 0, rsMain.Rows(0)("TODrateUPto"))
                intD = IIf(IsDBNull(rsMain.Rows(0)("TodDaysAbove")), 0, rsMain.Rows(0)("TodDaysAbove"))
                decP = IIf(IsDBNull(rsMain.Rows(0)("TODRateAbove")), 0, rsMain.Rows(0)("TODRateAbove"))

                ' A single change-history object receives every entry from this call.
                Dim objCHistory As New bChangeHistory

                'now compare the form value with existing value
                If intR <> AutoNo Then
                    IsModified = True
                    ' Each entry passes the table name, the field name, the old value and an "Old
                    ' …" text, then the new value and a "New …" text. It also passes WorkingDate,
                    ' Operator_Renamed and mAcType, and ends with ch, which Val(CStr(ch)) turns
                    ' into the Double 1.
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "AutoNo", intR, "Old AutoNo: " & intR, AutoNo, "New AutoNo: " & AutoNo, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If
                ' Decimal equality ignores scale, so a stored 10.50 and a property of 10.5 are
                ' equal and produce no entry.
                If decJ <> TODAllowedUpToTotLimit Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "TODAllowedUpToTotLimit", decJ, "Old TODAllowedUpToTotLimit: " & decJ, TODAllowedUpToTotLimit, "New TODAllowedUpToTotLimit: " & TODAllowedUpToTotLimit, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If
                If intO <> TotalLimitPer Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "TotalLimitPer", intO, "Old TotalLimitPer: " & intO, TotalLimitPer, "New TotalLimitPer: " & TotalLimitPer, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If
                If intH <> MaxTodAllowedInMonth Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "MaxTodAllowedInMonth", intH, "Old MaxTodAllowedInMonth: " & intH, MaxTodAllowedInMonth, "New MaxTodAllowedInMonth: " & MaxTodAllowedInMonth, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If

                If intFF <> AcBaseType Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "AcBaseType", intFF, "Old AcBaseType: " & intFF, AcBaseType, "New AcBaseType: " & AcBaseType, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If
                If intE <> MidDays Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "MidDays", intE, "Old MidDays: " & intE, MidDays, "New MidDays: " & MidDays, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If
                If intN <> MaxDays Then
                    IsModified = True
                    ' Example: a stored MaxDays of 30 with MaxDays set to 45 adds one entry with
                    ' old value 30, text "Old MaxDays: 30", new value 45 and text "New MaxDays:
                    ' 45". A stored NULL with MaxDays still 0 adds nothing.
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "MaxDays", intN, "Old MaxDays: " & intN, MaxDays, "New MaxDays: " & MaxDays, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If
                If intM <> PeriodBtwTwoTOD Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "PeriodBtwTwoTOD", intM, "Old PeriodBtwTwoTOD: " & intM, PeriodBtwTwoTOD, "New PeriodBtwTwoTOD: " & PeriodBtwTwoTOD, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If

                ' The from-month and to-month fields are compared and logged separately, so
                ' changing both adds two entries under the same TransNo.
                If intI <> TODNotallowedFromMth Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "TODNotallowedFromMth", intI, "Old TODNotallowedFromMth: " & intI, TODNotallowedFromMth, "New TODNotallowedFromMth: " & TODNotallowedFromMth, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If

                If intII <> TODNotAllowedToMth Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "TODNotAllowedToMth", intII, "Old TODNotAllowedToMth: " & intII, TODNotAllowedToMth, "New TODNotAllowedToMth: " & TODNotAllowedToMth, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If


                ' Fields compare independently: changing PeriodAfterAcOpen alone adds exactly one
                ' entry, however many other comparisons run.
                If intF <> PeriodAfterAcOpen Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "PeriodAfterAcOpen", intF, "Old PeriodAfterAcOpen: " & intF, PeriodAfterAcOpen, "New PeriodAfterAcOpen: " & PeriodAfterAcOpen, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If


                If intL <> ToddaysUpto Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "ToddaysUpto", intL, "Old ToddaysUpto: " & intL, ToddaysUpto, "New ToddaysUpto: " & ToddaysUpto, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If
                If decH <> TODrateUPto Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "TODrateUPto", decH, "Old TODrateUPto: " & decH, TODrateUPto, "New TODrateUPto: " & TODrateUPto, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If


                If intD <> TodDaysAbove Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "TodDaysAbove", intD, "Old TodDaysAbove: " & intD, TodDaysAbove, "New TodDaysAbove: " & TodDaysAbove, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If
                ' This is the last comparison. If none of the fields differ, the call ends having
                ' added no entries, though TransNo and WorkingDate were still fetched.
                If decP <> TODRateAbove Then
                    IsModified = True
                    objCHistory.AddChanges(9999, TransNo, "TODEntryParameter", "TODRateAbove", decP, "Old TODRateAbove: " & decP, TODRateAbove, "New TODRateAbove: " & TODRateAbove, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mAcType, 0, Val(CStr(ch)))
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the stored record for the given account type into rsMain. It returns True and fills
    ''' the properties only when at least one row comes back; otherwise it returns False and leaves
    ''' the properties as they were. The parameter shadows the AcType property, so an omitted
    ''' argument queries with 0, not the property's value.
    ''' </summary>
    Public Function GetRecord(Optional ByVal AcType As Short = 0) As Boolean
        Dim dtODB As New CBSData.dTODEntryParameter
        Try
            ' The second argument is always Nothing. rsMain is replaced even when the result has
            ' no rows, so a later InsertUpdateRecord uses that empty table instead of loading
            ' again.
            Me.rsMain = dtODB.GetRecord(AcType, Nothing)
            ' With an empty result, the function's default False is returned, and an insert then
            ' adds the first row.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Public entry point for releasing rsMain. SuppressFinalize follows because the release has
    ''' already run here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)

        ' Repeated calls do nothing after the first, because the flag is set before any release
        ' step runs.
        If Not Me.disposed Then
            Me.disposed = True
            ' Rows are cleared before the table is disposed, and rsMain is set to Nothing
            ' afterwards. A later InsertUpdateRecord would then find no table and call GetRecord
            ' to load it again.
            If Me.rsMain IsNot Nothing Then
                If (Me.rsMain.Rows.Count <> 0) Then
                    Me.rsMain.Rows.Clear()
                End If
                Me.rsMain.Dispose()
            End If
            Me.rsMain = Nothing
        End If
    End Sub
End Class
