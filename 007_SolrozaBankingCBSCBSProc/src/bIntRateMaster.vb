' Holds one interest-rate master record for an account: rate type, starting and ending dates, ten
' amount/rate pairs, and operator, supervisor and authorisation fields. Every Get method asks a
' dIntRateMaster data object for a DataTable, keeps it in rsMain and copies its first row into the
' properties through FillProperties. InsertUpdateRecord copies the properties back with FillRs,
' saves the table, and logs field-level differences to bChangeHistory through RecordChanges.
' ReverseInterestDetails replays history rows to put old values back. Because rsMain is shared, an
' update should follow a load of the same record; otherwise the save path switches to an insert.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Implements IDisposable so callers can release objHist and the cached rsMain table; Dispose
''' should be called once the object is no longer needed.
''' </summary>
Public Class bIntRateMaster
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Guard flag that lets the cleanup in Dispose(Boolean) run only once, even if Dispose is
    ''' called repeatedly.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Module name handed to LANVOVEXError, together with a method name, whenever an exception is
    ''' wrapped and rethrown.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntRateMaster"

    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarRateType As Short
    ''' <summary>
    ''' Date fields are typed Object so they can hold DBNull.Value when FillProperties reads a null
    ''' column, or Nothing when never set; FillRs writes both cases as DBNull.
    ''' </summary>
    Private mvarCreationDate As Object
    Private mvarStartingDate As Object
    Private mvarEndingDate As Object
    ''' <summary>
    ''' The ten amount/rate pairs are separate fields, and each pair is read, saved and compared for
    ''' history by its own name. Adding a pair therefore means changing FillProperties, FillRs and
    ''' RecordChanges together.
    ''' </summary>
    Private mvarAmount1 As Decimal
    Private mvarRate1 As Decimal
    Private mvarAmount2 As Decimal
    Private mvarRate2 As Decimal
    Private mvarAmount3 As Decimal
    Private mvarRate3 As Decimal
    Private mvarAmount4 As Decimal
    Private mvarRate4 As Decimal
    Private mvarAmount5 As Decimal
    Private mvarRate5 As Decimal
    Private mvarAmount6 As Decimal
    Private mvarRate6 As Decimal
    Private mvarAmount7 As Decimal
    Private mvarRate7 As Decimal
    Private mvarAmount8 As Decimal
    Private mvarRate8 As Decimal
    Private mvarAmount9 As Decimal
    Private mvarRate9 As Decimal
    Private mvarAmount10 As Decimal
    Private mvarRate10 As Decimal
    Private mvarModifiedDate As Object
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Value of the Auto column. FillRs never writes it back, while GetRecordByAutoNo and every
    ''' history entry use it as the record key.
    ''' </summary>
    Private mvarAuto As Integer
    ''' <summary>
    ''' Passed as the user to every history entry that RecordChanges writes.
    ''' </summary>
    Public lngUserID As Integer
    Private mvarWorkingDate As Object
    ''' <summary>
    ''' History is logged only when this equals AcAddEditEnum.Add; any other value makes
    ''' InsertUpdateRecord save without calling RecordChanges.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
    ''' <summary>
    ''' Zero means RecordChanges draws the next BatchID from bRunningNumbers. A caller can preset a
    ''' value so several saves share one batch; RecordChanges resets it to 0 after logging.
    ''' </summary>
    Public pBatchID As Integer
    Public objHist As bChangeHistory   'Changedetails n History

    ''' <summary>
    ''' When True, RecordChanges swaps the old and new values it logs for amount/rate pairs 1 to 5.
    ''' </summary>
    Private mvarIsForDateChange As Boolean
    ''' <summary>
    ''' Last table loaded by any Get method. FillProperties, FillRs, InsertUpdateRecord,
    ''' RecordChanges and ReverseInterestDetails all read or write it, so each Get call replaces
    ''' what the other methods work on.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs fills; InsertUpdateRecord also points it at each newly added row.
    ''' </summary>
    Private dr As DataRow

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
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


    Public Property RateType() As Short
        Get
            RateType = mvarRateType
        End Get
        Set(ByVal Value As Short)
            mvarRateType = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a date, DBNull.Value or Nothing; see the date fields above for how each is saved.
    ''' </summary>
    Public Property CreationDate() As Object
        Get
            CreationDate = mvarCreationDate
        End Get
        Set(ByVal Value As Object)
            mvarCreationDate = Value
        End Set
    End Property

    Public Property WorkingDate() As Object
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As Object)
            mvarWorkingDate = Value
        End Set
    End Property

    Public Property StartingDate() As Object
        Get
            StartingDate = mvarStartingDate
        End Get
        Set(ByVal Value As Object)
            mvarStartingDate = Value
        End Set
    End Property

    Public Property EndingDate() As Object
        Get
            EndingDate = mvarEndingDate
        End Get
        Set(ByVal Value As Object)
            mvarEndingDate = Value
        End Set
    End Property

    Public Property Amount1() As Decimal
        Get
            Amount1 = mvarAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount1 = Value
        End Set
    End Property

    Public Property Rate1() As Decimal
        Get
            Rate1 = mvarRate1
        End Get
        Set(ByVal Value As Decimal)
            mvarRate1 = Value
        End Set
    End Property


    Public Property Amount2() As Decimal
        Get
            Amount2 = mvarAmount2
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount2 = Value
        End Set
    End Property

    Public Property Rate2() As Decimal
        Get
            Rate2 = mvarRate2
        End Get
        Set(ByVal Value As Decimal)
            mvarRate2 = Value
        End Set
    End Property

    Public Property Amount3() As Decimal
        Get
            Amount3 = mvarAmount3
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount3 = Value
        End Set
    End Property

    Public Property Rate3() As Decimal
        Get
            Rate3 = mvarRate3
        End Get
        Set(ByVal Value As Decimal)
            mvarRate3 = Value
        End Set
    End Property

    Public Property Amount4() As Decimal
        Get
            Amount4 = mvarAmount4
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount4 = Value
        End Set
    End Property

    Public Property Rate4() As Decimal
        Get
            Rate4 = mvarRate4
        End Get
        Set(ByVal Value As Decimal)
            mvarRate4 = Value
        End Set
    End Property

    Public Property Amount5() As Decimal
        Get
            Amount5 = mvarAmount5
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount5 = Value
        End Set
    End Property

    Public Property Rate5() As Decimal
        Get
            Rate5 = mvarRate5
        End Get
        Set(ByVal Value As Decimal)
            mvarRate5 = Value
        End Set
    End Property

    Public Property Amount6() As Decimal
        Get
            Amount6 = mvarAmount6
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount6 = Value
        End Set
    End Property

    Public Property Rate6() As Decimal
        Get
            Rate6 = mvarRate6
        End Get
        Set(ByVal Value As Decimal)
            mvarRate6 = Value
        End Set
    End Property

    Public Property Amount7() As Decimal
        Get
            Amount7 = mvarAmount7
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount7 = Value
        End Set
    End Property

    Public Property Rate7() As Decimal
        Get
            Rate7 = mvarRate7
        End Get
        Set(ByVal Value As Decimal)
            mvarRate7 = Value
        End Set
    End Property

    Public Property Amount8() As Decimal
        Get
            Amount8 = mvarAmount8
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount8 = Value
        End Set
    End Property

    Public Property Rate8() As Decimal
        Get
            Rate8 = mvarRate8
        End Get
        Set(ByVal Value As Decimal)
            mvarRate8 = Value
        End Set
    End Property

    Public Property Amount9() As Decimal
        Get
            Amount9 = mvarAmount9
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount9 = Value
        End Set
    End Property

    Public Property Rate9() As Decimal
        Get
            Rate9 = mvarRate9
        End Get
        Set(ByVal Value As Decimal)
            mvarRate9 = Value
        End Set
    End Property

    Public Property Amount10() As Decimal
        Get
            Amount10 = mvarAmount10
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount10 = Value
        End Set
    End Property

    Public Property Rate10() As Decimal
        Get
            Rate10 = mvarRate10
        End Get
        Set(ByVal Value As Decimal)
            mvarRate10 = Value
        End Set
    End Property

    Public Property ModifiedDate() As Object
        Get
            ModifiedDate = mvarModifiedDate
        End Get
        Set(ByVal Value As Object)
            mvarModifiedDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Zero stands for "no operator". FillRs stores 0 as DBNull and FillProperties reads DBNull
    ''' back as 0, so the value round-trips. Supervisor follows the same rule.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from the Auto column but never written by FillRs, so setting it has no effect on the
    ''' saved row.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by date-change callers before saving; it only affects how RecordChanges orders old and
    ''' new values.
    ''' </summary>
    Public Property IsForDateChange() As Boolean
        Get
            IsForDateChange = mvarIsForDateChange
        End Get
        Set(ByVal value As Boolean)
            mvarIsForDateChange = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row; every
    ''' caller checks Rows.Count first. Numeric nulls become 0 and date nulls stay DBNull. The
    ''' Object-to-typed assignments depend on implicit conversion because only Option Explicit is
    ''' set. For example, a null Rate3 gives Rate3 = 0, and a null EndingDate leaves EndingDate as
    ''' DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        Try

            ' IIf evaluates both branches, so the column value is read even when it is null; that
            ' works because Item returns DBNull rather than throwing.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            RateType = IIf(IsDBNull(rsMain.Rows(0).Item("RateType")), 0, rsMain.Rows(0).Item("RateType"))
            CreationDate = IIf(IsDBNull(rsMain.Rows(0).Item("CreationDate")), DBNull.Value, rsMain.Rows(0).Item("CreationDate"))
            StartingDate = IIf(IsDBNull(rsMain.Rows(0).Item("StartingDate")), DBNull.Value, rsMain.Rows(0).Item("StartingDate"))
            EndingDate = IIf(IsDBNull(rsMain.Rows(0).Item("EndingDate")), DBNull.Value, rsMain.Rows(0).Item("EndingDate"))
            Amount1 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount1")), 0, rsMain.Rows(0).Item("Amount1"))
            Rate1 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate1")), 0, rsMain.Rows(0).Item("Rate1"))
            Amount2 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount2")), 0, rsMain.Rows(0).Item("Amount2"))
            Rate2 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate2")), 0, rsMain.Rows(0).Item("Rate2"))
            Amount3 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount3")), 0, rsMain.Rows(0).Item("Amount3"))
            Rate3 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate3")), 0, rsMain.Rows(0).Item("Rate3"))
            Amount4 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount4")), 0, rsMain.Rows(0).Item("Amount4"))
            Rate4 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate4")), 0, rsMain.Rows(0).Item("Rate4"))
            Amount5 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount5")), 0, rsMain.Rows(0).Item("Amount5"))
            Rate5 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate5")), 0, rsMain.Rows(0).Item("Rate5"))
            ModifiedDate = IIf(IsDBNull(rsMain.Rows(0).Item("ModifiedDate")), DBNull.Value, rsMain.Rows(0).Item("ModifiedDate"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            Amount6 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount6")), 0, rsMain.Rows(0).Item("Amount6"))
            Rate6 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate6")), 0, rsMain.Rows(0).Item("Rate6"))
            Amount7 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount7")), 0, rsMain.Rows(0).Item("Amount7"))
            Rate7 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate7")), 0, rsMain.Rows(0).Item("Rate7"))
            Amount8 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount8")), 0, rsMain.Rows(0).Item("Amount8"))
            Rate8 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate8")), 0, rsMain.Rows(0).Item("Rate8"))
            Amount9 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount9")), 0, rsMain.Rows(0).Item("Amount9"))
            Rate9 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate9")), 0, rsMain.Rows(0).Item("Rate9"))
            Amount10 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount10")), 0, rsMain.Rows(0).Item("Amount10"))
            Rate10 = IIf(IsDBNull(rsMain.Rows(0).Item("Rate10")), 0, rsMain.Rows(0).Item("Rate10"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the current property values into row 0 of rsMain so the
    ''' data layer can save the table. Column names must exist in rsMain, or Item throws and the
    ''' error is wrapped.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Always targets the first row, whatever row InsertUpdateRecord has just added.
            dr = rsMain.Rows.Item(0)
            dr.Item("BranchCode") = BranchCode
            dr.Item("Acno") = Acno
            dr.Item("RateType") = RateType
            ' IsNothing(DBNull.Value) is False, so a DBNull loaded by FillProperties passes
            ' through unchanged, while a date that was never set (Nothing) is stored as DBNull.
            dr.Item("CreationDate") = IIf(IsNothing(CreationDate), DBNull.Value, CreationDate)
            dr.Item("StartingDate") = IIf(IsNothing(StartingDate), DBNull.Value, StartingDate)
            dr.Item("EndingDate") = IIf(IsNothing(EndingDate), DBNull.Value, EndingDate)
            dr.Item("Amount1") = Amount1
            dr.Item("Rate1") = Rate1
            dr.Item("Amount2") = Amount2
            dr.Item("Rate2") = Rate2
            dr.Item("Amount3") = Amount3
            dr.Item("Rate3") = Rate3
            dr.Item("Amount4") = Amount4
            dr.Item("Rate4") = Rate4
            dr.Item("Amount5") = Amount5
            dr.Item("Rate5") = Rate5
            dr.Item("ModifiedDate") = IIf(IsNothing(ModifiedDate), DBNull.Value, ModifiedDate)
            ' Mirror of the null-to-0 rule in FillProperties: 0 goes back to the database as
            ' DBNull.
            dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            ' The Auto column is deliberately absent from this list, so the stored Auto value is
            ' left as the row already had it.
            dr.Item("Authorised") = Authorised
            dr.Item("Amount6") = Amount6
            dr.Item("Rate6") = Rate6
            dr.Item("Amount7") = Amount7
            dr.Item("Rate7") = Rate7
            dr.Item("Amount8") = Amount8
            dr.Item("Rate8") = Rate8
            dr.Item("Amount9") = Amount9
            dr.Item("Rate9") = Rate9
            dr.Item("Amount10") = Amount10
            dr.Item("Rate10") = Rate10


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the record for an account, rate type and date through the data layer. Returns True and
    ''' fills the properties when at least one row comes back; otherwise it returns False and leaves
    ''' the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal dblAcNo As Double, ByVal intRateTp As InterestRateTypeEnum, ByVal pForDate As Object) As Boolean

        Dim objInput As dIntRateMaster

        Try
            objInput = New dIntRateMaster

            ' rsMain is replaced even when the result is empty. A following InsertUpdateRecord in
            ' Update mode then sees zero rows and turns into an insert.
            rsMain = objInput.GetRecord(dblAcNo, intRateTp, pForDate)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objInput = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same load pattern as GetRecord, but uses the data layer's GetChangeIntRate query.
    ''' RecordChanges calls it on a separate instance to fetch the stored values it compares
    ''' against.
    ''' </summary>
    Public Function GetChangeIntRate(ByVal dblAcNo As Double, ByVal intRateTp As InterestRateTypeEnum, ByVal pForDate As Object) As Boolean

        Dim objInput As dIntRateMaster

        Try
            objInput = New dIntRateMaster

            rsMain = objInput.GetChangeIntRate(dblAcNo, intRateTp, pForDate)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetChangeIntRate = True
            Else
                GetChangeIntRate = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objInput = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties and returns the data layer's success flag. UpdateMode is ByRef,
    ''' so the caller sees it changed to Insert when no stored row was found. On success it
    ''' refreshes the properties from the saved table and writes history when AddEdit is Add.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim blnDone As Boolean
        Dim objInput As dIntRateMaster
        Try
            objInput = New dIntRateMaster

            ' Or evaluates both sides, but only UpdateMode is read when rsMain is Nothing, so this
            ' is safe to reach before any load. GetRecord with account 0 is used here to obtain a
            ' table with the right columns, and a blank row is appended.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0, InterestRateTypeEnum.SavingsInterestRate, StartingDate) 'We need daat structure to lop thru control
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' Update was requested, but the last load found nothing, e.g. GetRecord returned False
            ' earlier. The mode becomes Insert (visible to the caller) and a blank row is
            ' appended.
            If ((Not rsMain Is Nothing) AndAlso (UpdateMode = DataUpdateEnum.Update) AndAlso (rsMain.Rows.Count = 0)) Then
                UpdateMode = DataUpdateEnum.Insert
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            ' History for an update must be taken before FillRs. RecordChanges looks up the stored
            ' record using the key columns still sitting in rsMain's last row, and FillRs would
            ' overwrite those with the new values.
            If AddEdit = AcAddEditEnum.Add And UpdateMode = DataUpdateEnum.Update Then
                RecordChanges(DataUpdateEnum.Update)
            End If

            FillRs()
            ' The data layer receives the whole rsMain table, including any rows added above.
            blnDone = objInput.InsertUpdateRecord(rsMain)
            objInput = Nothing

            If blnDone Then
                ' Reloads the properties from the table the data layer returned, so they reflect
                ' whatever the save left in row 0.
                FillProperties()
                ' Insert history is written after the save so that Auto_Renamed, just refreshed by
                ' FillProperties, carries the saved row's Auto value into the entry.
                If AddEdit = AcAddEditEnum.Add And UpdateMode = DataUpdateEnum.Insert Then
                    RecordChanges(DataUpdateEnum.Insert) 'Changedetails n History
                End If
            End If
            InsertUpdateRecord = blnDone

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objInput = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows for an account, optionally narrowed by an Auto value, or Nothing when there
    ''' are none; callers must test for Nothing rather than an empty table. It does not touch rsMain
    ''' or the properties.
    ''' </summary>
    Public Function GetList(ByVal dblAcNo As Double, Optional ByVal lngAuto As Long = 0) As DataTable

        Try
            Dim objInput As dIntRateMaster
            Dim recData As DataTable


            objInput = New dIntRateMaster

            ' A zero lngAuto selects the data-layer overload without the Auto filter, so 0 can
            ' never be used as a real filter value.
            If lngAuto <> 0 Then
                recData = objInput.GetList(dblAcNo, lngAuto)
            Else
                recData = objInput.GetList(dblAcNo)
            End If

            If recData.Rows.Count > 0 Then
                Return recData
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Load pattern as in GetRecord, using the data layer's conditional query with an
    ''' effective-from value. Returns True and fills the properties only when a row is found.
    ''' </summary>
    Public Function GetRecordByConditional(ByVal dblAcNo As Double, ByVal intRateType As InterestRateTypeEnum, ByVal vEffectiveFrom As Object) As Boolean
        Try

            Dim objInput As New dIntRateMaster
            rsMain = objInput.GetRecordByConditional(dblAcNo, intRateType, vEffectiveFrom)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByConditional = True
            Else
                GetRecordByConditional = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByConditional", g_modName)
        End Try
    End Function
    'ChangeDetails and History------------------------------------------------------------------------
    Private Sub RecordChanges(ByVal UpdateMode As DataUpdateEnum)
        ' RecordChanges writes history for this record into bChangeHistory under one batch. For
        ' Insert it writes a single "New Record" entry. For Update it loads the stored record into
        ' objCurRec and writes one entry per amount, rate or starting date that differs from this
        ' object's values.
        Dim objCurRec As bIntRateMaster
        Dim rsOldRec As DataTable
        Dim ddate As Object
        Dim i As Integer
        Dim intModCode As Short
        Dim objReceipt As bRunningNumbers

        ' A separate instance is used so that loading the stored record does not replace this
        ' object's rsMain or its new property values.
        objCurRec = New bIntRateMaster
        rsOldRec = New DataTable
        Try
            objHist = New bChangeHistory
            ' A zero batch means no caller supplied one, so the next BatchID is taken from the
            ' running-numbers sequence.
            If pBatchID = 0 Then
                objReceipt = New bRunningNumbers
                pBatchID = objReceipt.NextNumber(RunningNumbersEnum.BatchID)
            End If

            ' Every entry is stamped with the branch's working date rather than the clock date.
            ddate = FetchWorkingDate(BranchCode)
            ' RateType selects the module code passed to every history entry: 1 gives 16, 2 gives
            ' 15, 3 and 7 give 17, and 4 gives 19. Any other rate type leaves intModCode at 0.
            If RateType = 1 Then
                intModCode = 16
            ElseIf RateType = 2 Then
                intModCode = 15
            ElseIf RateType = 3 Or RateType = 7 Then
                intModCode = 17
            ElseIf RateType = 4 Then
                intModCode = 19
            End If

            ' An insert writes one summary entry keyed by Auto_Renamed instead of comparing
            ' fields.
            If UpdateMode = DataUpdateEnum.Insert Then
                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Auto", "New Record", "New Record", "New Record", "New Interest Record", Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
            Else

                With rsMain
                    ' The lookup key is taken from the last row of rsMain, which before FillRs
                    ' still holds the stored values.
                    i = .Rows.Count - 1

                    ' No loaded row means nothing to compare. Exiting here also skips the pBatchID
                    ' reset at the end.
                    If i < 0 Then Exit Sub

                    ' Column lookups by name on a DataRow ignore case, so the lowercase names
                    ' match the same columns FillProperties reads. If no stored record is found,
                    ' nothing is logged.
                    If objCurRec.GetChangeIntRate(.Rows(i).Item("Acno"), .Rows(i).Item("ratetype"), .Rows(i).Item("startingdate")) Then

                        With objCurRec
                            ' The Decimal properties can never be DBNull, so the IIf always yields
                            ' the property and this is a plain inequality test. For pairs 1 to 5,
                            ' IsForDateChange swaps the order: with a stored Amount1 of 1000 and a
                            ' new Amount1 of 2000, a normal save logs old 1000 and new 2000, while
                            ' a date-change save logs old 2000 and new 1000.
                            If IIf(IsDBNull(.Amount1), 0, .Amount1) <> Amount1 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount1", Amount1, "Old Amount1: " & Amount1, .Amount1, "New Amount1: " & .Amount1, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount1", .Amount1, "Old Amount1: " & .Amount1, Amount1, "New Amount1: " & Amount1, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Rate1), 0, .Rate1) <> Rate1 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate1", Rate1, "Old Rate1 : " & Rate1, .Rate1, "New Rate1 : " & .Rate1, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate1", .Rate1, "Old Rate1 : " & .Rate1, Rate1, "New Rate1 : " & Rate1, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Amount2), 0, .Amount2) <> Amount2 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount2", Amount2, "Old Amount2: " & Amount2, .Amount2, "New Amount2: " & .Amount2, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount2", .Amount2, "Old Amount2: " & .Amount2, Amount2, "New Amount2: " & Amount2, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Rate2), 0, .Rate2) <> Rate2 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate2", Rate2, "Old Rate2 : " & Rate2, .Rate2, "New Rate2 : " & .Rate2, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate2", .Rate2, "Old Rate2 : " & .Rate2, Rate2, "New Rate2 : " & Rate2, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Amount3), 0, .Amount3) <> Amount3 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount3", Amount3, "Old Amount3: " & Amount3, .Amount3, "New Amount3: " & .Amount3, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount3", .Amount3, "Old Amount3: " & .Amount3, Amount3, "New Amount3: " & Amount3, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Rate3), 0, .Rate3) <> Rate3 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate3", Rate3, "Old Rate3 : " & Rate3, .Rate3, "New Rate3 : " & .Rate3, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate3", .Rate3, "Old Rate3 : " & .Rate3, Rate3, "New Rate3 : " & Rate3, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Amount4), 0, .Amount4) <> Amount4 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount4", Amount4, "Old Amount4: " & Amount4, .Amount4, "New Amount4: " & .Amount4, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount4", .Amount4, "Old Amount4: " & .Amount4, Amount4, "New Amount4: " & Amount4, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Rate4), 0, .Rate4) <> Rate4 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate4", Rate4, "Old Rate4 : " & Rate4, .Rate4, "New Rate4 : " & .Rate4, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate4", .Rate4, "Old Rate4 : " & .Rate4, Rate4, "New Rate4 : " & Rate4, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Amount5), 0, .Amount5) <> Amount5 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount5", Amount5, "Old Amount5: " & Amount5, .Amount5, "New Amount5: " & .Amount5, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount5", .Amount5, "Old Amount5: " & .Amount5, Amount5, "New Amount5: " & Amount5, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            If IIf(IsDBNull(.Rate5), 0, .Rate5) <> Rate5 Then
                                If mvarIsForDateChange = True Then
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate5", Rate5, "Old Rate5 : " & Rate5, .Rate5, "New Rate5 : " & .Rate5, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                Else
                                    objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate5", .Rate5, "Old Rate5 : " & .Rate5, Rate5, "New Rate5 : " & Rate5, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                                End If
                            End If
                            ' Pairs 6 to 10 ignore IsForDateChange and always log the stored value
                            ' as old and this object's value as new.
                            If IIf(IsDBNull(.Amount6), 0, .Amount6) <> Amount6 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount6", .Amount6, "Old Amount6: " & .Amount6, Amount6, "New Amount6: " & Amount6, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Rate6), 0, .Rate6) <> Rate6 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate6", .Rate6, "Old Rate6 : " & .Rate6, Rate6, "New Rate6 : " & Rate6, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Amount7), 0, .Amount7) <> Amount7 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount7", .Amount7, "Old Amount7: " & .Amount7, Amount7, "New Amount7: " & Amount7, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Rate7), 0, .Rate7) <> Rate7 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate7", .Rate7, "Old Rate7 : " & .Rate7, Rate7, "New Rate7 : " & Rate7, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Amount8), 0, .Amount8) <> Amount8 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount8", .Amount8, "Old Amount8: " & .Amount8, Amount8, "New Amount8: " & Amount8, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Rate8), 0, .Rate8) <> Rate8 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate8", .Rate8, "Old Rate8 : " & .Rate8, Rate8, "New Rate8 : " & Rate8, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Amount9), 0, .Amount9) <> Amount9 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount9", .Amount9, "Old Amount9: " & .Amount9, Amount9, "New Amount9: " & Amount9, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Rate9), 0, .Rate9) <> Rate9 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate9", .Rate9, "Old Rate9 : " & .Rate9, Rate9, "New Rate9 : " & Rate9, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Amount10), 0, .Amount10) <> Amount10 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Amount10", .Amount10, "Old Amount10: " & .Amount10, Amount10, "New Amount10: " & Amount10, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            If IIf(IsDBNull(.Rate10), 0, .Rate10) <> Rate10 Then
                                objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "Rate10", .Rate10, "Old Rate10 : " & .Rate10, Rate10, "New Rate10 : " & Rate10, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                            End If
                            ' A null stored starting date is treated as an empty string before the
                            ' late-bound comparison, so a null stored date against a set new date
                            ' is logged as a change.
                            If IIf(IsDBNull(.StartingDate), "", .StartingDate) <> StartingDate Then objHist.AddChanges(BranchCode, pBatchID, "IntRateMaster", "StartingDate", StartingDate, "Old Starting Date : " & StartingDate, StartingDate, "New Starting Date : " & .StartingDate, Acno, 0, ddate, lngUserID, 0, 0, 0, DBNull.Value, Auto_Renamed, RateType, intModCode)
                        End With
                    End If
                End With
            End If

            ' Clearing the batch makes the next save without a preset batch start a new one.
            pBatchID = 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            objReceipt = Nothing
        End Try
    End Sub

    'For Date Change...
    Public Function ReverseInterestDetails(ByRef rsHist As DataTable) As Boolean
        ' ReverseInterestDetails undoes logged changes from history rows. Each row names a record
        ' by its Auto value (FirstCode) and a column by its ordinal (FieldCode). The method either
        ' deletes the record, when the old value is the insert marker, or writes the old value
        ' back, saving after each row. rsHist is only read.
        Dim objData As dIntRateMaster
        Try
            objData = New dIntRateMaster
            ' An empty history table skips the loop, and the method still returns True.
            If rsHist.Rows.Count > 0 Then

                ' This dr is the loop's own variable and hides the class field of the same name
                ' inside the loop.
                For Each dr As DataRow In rsHist.Rows
                    ' Each history row reloads rsMain and the properties; rows whose record no
                    ' longer exists are skipped without error.
                    If GetRecordByAutoNo(dr("FirstCode")) = True Then
                        ' FieldCode is matched against the column index, so the reversal depends
                        ' on the column order of the table GetRecordByAutoNo returns.
                        For lngColID As Short = 0 To rsMain.Columns.Count - 1
                            If dr.Item("FieldCode") = lngColID Then
                                ' Concatenating "" turns a DBNull OldValue into an empty string
                                ' before Trim and UCase. The comparison is case-insensitive, so
                                ' "New Record", the text RecordChanges passes for an insert,
                                ' matches.
                                If UCase(Trim(dr.Item("OldValue") & "")) = "NEW RECORD" Then
                                    ' Marks the row deleted; the following save passes that
                                    ' deletion to the data layer.
                                    rsMain.Rows(0).Delete()
                                Else
                                    ' Writes the logged old value straight into the matched
                                    ' column, relying on the column to accept the stored value's
                                    ' type.
                                    rsMain.Rows(0).Item(lngColID) = dr.Item("OldValue")
                                End If
                                objData.InsertUpdateRecord(rsMain)

                                ' Only the first matching column is reversed, so each history row
                                ' restores exactly one field.
                                Exit For
                            End If
                        Next

                    End If

                Next
            End If
            ' True means no exception occurred, not that any row was changed.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseInterestDetails", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads a record by its Auto value. When no row is found, the function falls through and
    ''' returns the Boolean default, False, leaving the properties unchanged.
    ''' </summary>
    Public Function GetRecordByAutoNo(ByVal pAutoNo As Integer) As Boolean

        Dim objInput As dIntRateMaster

        Try
            objInput = New dIntRateMaster

            rsMain = objInput.GetRecordByAutoNo(pAutoNo)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAutoNo", g_modName)
        Finally
            objInput = Nothing
        End Try
    End Function

    'To Get the RecordSet of the Passed Parameters
    Public Function GetRecordSet(ByVal dblAcNo As Double, ByVal intRateTp As InterestRateTypeEnum, ByVal pForDate As Object) As DataTable

        ' Runs the same query as GetRecord but returns the table itself, including an empty one,
        ' after filling the properties when a row exists; rsMain is replaced either way.
        Dim objInput As dIntRateMaster

        Try
            objInput = New dIntRateMaster

            rsMain = objInput.GetRecord(dblAcNo, intRateTp, pForDate)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
            End If
            Return rsMain

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objInput = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Standard dispose pattern: cleans up managed members and then tells the garbage collector
    ''' that no finalization is needed.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' Implement IDisposable.

    Private Overloads Sub Dispose(disposing As Boolean)
        ' Later calls do nothing once the flag is set.
        If Not Me.disposed Then

            If disposing Then

                ' objHist is disposed only on the managed path; in both cases the reference is
                ' dropped below.
                If objHist IsNot Nothing Then
                    objHist.Dispose()
                End If

            End If
            disposed = True
            objHist = Nothing

            ' Rows are cleared before the table is disposed, and the field is set to Nothing so no
            ' method reuses the disposed table.
            If rsMain IsNot Nothing Then

                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If

                rsMain.Dispose()
            End If
            rsMain = Nothing

        End If

    End Sub

End Class
