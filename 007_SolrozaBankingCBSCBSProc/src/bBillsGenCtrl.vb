' Loads, edits and saves one row of bills control settings, keeping them as typed properties and
' mirroring them into the DataTable held in rsMain. GetRecord fetches the table through
' dBillsGenCtrl and copies row 0 into the properties. InsertUpdateRecord writes the properties
' back into row 0 and hands the table to dBillsGenCtrl to save. When AddEdit is Modify, every
' setting that differs from the loaded row is first logged through bChangeHistory under one batch
' number, before row 0 is overwritten. NULL and 0 are treated as the same value in both
' directions, so a stored 0 comes back as NULL after the next save.
#Region "Imports"
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

''' <summary>
''' Each method here, but none of the properties, catches any exception and rethrows it through
''' LANVOVEXError, tagged with the method name and gModuleName.
''' </summary>
Public Class bBillsGenCtrl
    Inherits BusinessCommon
#Region "Class Constants"
    ''' <summary>
    ''' Passed with every rethrown error so the failing class can be told apart from the method name
    ''' alone.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBillsGenCtrl"
#End Region
#Region "Class Variables"
    ''' <summary>
    ''' Backing fields for the fourteen settings properties. Each one matches the row column of the
    ''' same name, and a value of 0 here stands for a NULL column.
    ''' </summary>
    Private mvarICCAdviceNoGenerate As Short
    Private mvarICCTypewiseRemittance As Short
    Private mvarICCBookingInBatch As Short
    Private mvarOCCAcknowledgementPrinting As Short
    Private mvarIntDuringBillsPurchase As Short
    Private mvarLRDateLowerThanBillDate As Short
    Private mvarHundiDateLowerThanBilsDate As Short
    Private mvarOCCComputerValueChange As Short
    Private mvarOBCComputerValueChange As Short
    Private mvarPurchasePostdatedChq As Short
    Private mvarCreditIntOCCReceiveLate As Short
    ''' <summary>
    ''' Decimal, so a NULL rate loads as 0D and a zero rate is saved back as NULL.
    ''' </summary>
    Private mvarCreditIntRate As Decimal
    ''' <summary>
    ''' Declared Integer rather than Short, so stored values above 32767 load without the overflow
    ''' the Short settings would raise.
    ''' </summary>
    Private mvarCreditPLAcno As Integer
    Private mvarCreditIntAfterDays As Short
#End Region
#Region "Public Class Variables"

    ''' <summary>
    ''' Change-history batch number assigned by RecordChanges. It stays readable after
    ''' InsertUpdateRecord returns, and it keeps its previous value when a save runs without AddEdit
    ''' set to Modify.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Passed unchanged into every change-history entry. Set it before a Modify save; otherwise
    ''' each entry carries the Integer default of 0.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    ''' <summary>
    ''' Set to True by RecordChanges as soon as any setting differs from the loaded row. Nothing in
    ''' this class sets it back to False, so it stays True for the life of the object.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Holds the table returned by dBillsGenCtrl.GetRecord and is Nothing until GetRecord or
    ''' InsertUpdateRecord runs. Only row 0 is read by FillProperties and RecordChanges and written
    ''' by FillRs.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Only the Modify value changes behaviour in this class: it makes InsertUpdateRecord log the
    ''' differences before saving.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
#End Region
#Region "Class Properties"

    ''' <summary>
    ''' Each property below passes straight through to its backing field with no validation. The
    ''' only range check happens when FillProperties narrows a stored value into the property type.
    ''' </summary>
    Public Property ICCAdviceNoGenerate() As Short
        Get
            ICCAdviceNoGenerate = mvarICCAdviceNoGenerate
        End Get

        Set(ByVal Value As Short)
            mvarICCAdviceNoGenerate = Value
        End Set
    End Property
    Public Property ICCTypewiseRemittance() As Short
        Get
            ICCTypewiseRemittance = mvarICCTypewiseRemittance
        End Get

        Set(ByVal Value As Short)
            mvarICCTypewiseRemittance = Value
        End Set
    End Property
    Public Property ICCBookingInBatch() As Short
        Get
            ICCBookingInBatch = mvarICCBookingInBatch
        End Get

        Set(ByVal Value As Short)
            mvarICCBookingInBatch = Value
        End Set
    End Property
    Public Property OCCAcknowledgementPrinting() As Short
        Get
            OCCAcknowledgementPrinting = mvarOCCAcknowledgementPrinting
        End Get

        Set(ByVal Value As Short)
            mvarOCCAcknowledgementPrinting = Value
        End Set
    End Property
    Public Property IntDuringBillsPurchase() As Short
        Get
            IntDuringBillsPurchase = mvarIntDuringBillsPurchase
        End Get

        Set(ByVal Value As Short)
            mvarIntDuringBillsPurchase = Value
        End Set
    End Property
    Public Property LRDateLowerThanBillDate() As Short
        Get
            LRDateLowerThanBillDate = mvarLRDateLowerThanBillDate
        End Get

        Set(ByVal Value As Short)
            mvarLRDateLowerThanBillDate = Value
        End Set
    End Property
    Public Property HundiDateLowerThanBilsDate() As Short
        Get
            HundiDateLowerThanBilsDate = mvarHundiDateLowerThanBilsDate
        End Get

        Set(ByVal Value As Short)
            mvarHundiDateLowerThanBilsDate = Value
        End Set
    End Property
    Public Property OCCComputerValueChange() As Short
        Get
            OCCComputerValueChange = mvarOCCComputerValueChange
        End Get

        Set(ByVal Value As Short)
            mvarOCCComputerValueChange = Value
        End Set
    End Property
    Public Property OBCComputerValueChange() As Short
        Get
            OBCComputerValueChange = mvarOBCComputerValueChange
        End Get

        Set(ByVal Value As Short)
            mvarOBCComputerValueChange = Value
        End Set
    End Property
    Public Property PurchasePostdatedChq() As Short
        Get
            PurchasePostdatedChq = mvarPurchasePostdatedChq
        End Get

        Set(ByVal Value As Short)
            mvarPurchasePostdatedChq = Value
        End Set
    End Property
    Public Property CreditIntOCCReceiveLate() As Short
        Get
            CreditIntOCCReceiveLate = mvarCreditIntOCCReceiveLate
        End Get

        Set(ByVal Value As Short)
            mvarCreditIntOCCReceiveLate = Value
        End Set
    End Property
    Public Property CreditIntRate() As Decimal
        Get
            CreditIntRate = mvarCreditIntRate
        End Get

        Set(ByVal Value As Decimal)
            mvarCreditIntRate = Value
        End Set
    End Property
    Public Property CreditPLAcno() As Integer
        Get
            CreditPLAcno = mvarCreditPLAcno
        End Get

        Set(ByVal Value As Integer)
            mvarCreditPLAcno = Value
        End Set
    End Property
    Public Property CreditIntAfterDays() As Short
        Get
            CreditIntAfterDays = mvarCreditIntAfterDays
        End Get

        Set(ByVal Value As Short)
            mvarCreditIntAfterDays = Value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. It needs at least one row: GetRecord calls it
    ''' only after checking the count, and an empty table would raise an index error that is
    ''' rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' A DBNull column loads as 0. The IIf result is an Object narrowed to the property
                ' type, so a stored value above 32767 in a Short setting raises an overflow, which
                ' is rethrown through LANVOVEXError.
                Me.ICCAdviceNoGenerate = IIf(IsDBNull(.Rows(0).Item("ICCAdviceNoGenerate")) = True, 0, .Rows(0).Item("ICCAdviceNoGenerate"))
                Me.ICCTypewiseRemittance = IIf(IsDBNull(.Rows(0).Item("ICCTypewiseRemittance")) = True, 0, .Rows(0).Item("ICCTypewiseRemittance"))
                Me.ICCBookingInBatch = IIf(IsDBNull(.Rows(0).Item("ICCBookingInBatch")) = True, 0, .Rows(0).Item("ICCBookingInBatch"))
                Me.OCCAcknowledgementPrinting = IIf(IsDBNull(.Rows(0).Item("OCCAcknowledgementPrinting")) = True, 0, .Rows(0).Item("OCCAcknowledgementPrinting"))
                Me.IntDuringBillsPurchase = IIf(IsDBNull(.Rows(0).Item("IntDuringBillsPurchase")) = True, 0, .Rows(0).Item("IntDuringBillsPurchase"))
                Me.LRDateLowerThanBillDate = IIf(IsDBNull(.Rows(0).Item("LRDateLowerThanBillDate")) = True, 0, .Rows(0).Item("LRDateLowerThanBillDate"))
                Me.HundiDateLowerThanBilsDate = IIf(IsDBNull(.Rows(0).Item("HundiDateLowerThanBilsDate")) = True, 0, .Rows(0).Item("HundiDateLowerThanBilsDate"))
                Me.OCCComputerValueChange = IIf(IsDBNull(.Rows(0).Item("OCCComputerValueChange")) = True, 0, .Rows(0).Item("OCCComputerValueChange"))
                Me.OBCComputerValueChange = IIf(IsDBNull(.Rows(0).Item("OBCComputerValueChange")) = True, 0, .Rows(0).Item("OBCComputerValueChange"))
                Me.PurchasePostdatedChq = IIf(IsDBNull(.Rows(0).Item("PurchasePostdatedChq")) = True, 0, .Rows(0).Item("PurchasePostdatedChq"))
                Me.CreditIntOCCReceiveLate = IIf(IsDBNull(.Rows(0).Item("CreditIntOCCReceiveLate")) = True, 0, .Rows(0).Item("CreditIntOCCReceiveLate"))
                ' A stored rate such as 12.5 is assigned unchanged as a Decimal, while NULL gives
                ' the Integer 0, widened to 0D.
                Me.CreditIntRate = IIf(IsDBNull(.Rows(0).Item("CreditIntRate")) = True, 0, .Rows(0).Item("CreditIntRate"))
                ' The Integer target holds any stored value that fits in 32 bits.
                Me.CreditPLAcno = IIf(IsDBNull(.Rows(0).Item("CreditPLAcno")) = True, 0, .Rows(0).Item("CreditPLAcno"))
                Me.CreditIntAfterDays = IIf(IsDBNull(.Rows(0).Item("CreditIntAfterDays")) = True, 0, .Rows(0).Item("CreditIntAfterDays"))
            End With
        Catch ex As Exception
            ' The original exception is wrapped, so callers see the method name FillProperties
            ' rather than the failing column.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Does the reverse of FillProperties: it writes each property into row 0 and stores NULL
    ''' wherever the property is 0. For example, CreditIntAfterDays = 15 is saved as 15, while 0 is
    ''' saved as NULL and reloads as 0. Row 0 must already exist.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' IIf evaluates both arms and returns Object, so the column receives either
                ' DBNull.Value or the boxed property value.
                .Rows(0).Item("ICCAdviceNoGenerate") = IIf(Me.ICCAdviceNoGenerate = 0, System.DBNull.Value, Me.ICCAdviceNoGenerate)
                .Rows(0).Item("ICCTypewiseRemittance") = IIf(Me.ICCTypewiseRemittance = 0, System.DBNull.Value, Me.ICCTypewiseRemittance)
                .Rows(0).Item("ICCBookingInBatch") = IIf(Me.ICCBookingInBatch = 0, System.DBNull.Value, Me.ICCBookingInBatch)
                .Rows(0).Item("OCCAcknowledgementPrinting") = IIf(Me.OCCAcknowledgementPrinting = 0, System.DBNull.Value, Me.OCCAcknowledgementPrinting)
                .Rows(0).Item("IntDuringBillsPurchase") = IIf(Me.IntDuringBillsPurchase = 0, System.DBNull.Value, Me.IntDuringBillsPurchase)
                .Rows(0).Item("LRDateLowerThanBillDate") = IIf(Me.LRDateLowerThanBillDate = 0, System.DBNull.Value, Me.LRDateLowerThanBillDate)
                .Rows(0).Item("HundiDateLowerThanBilsDate") = IIf(Me.HundiDateLowerThanBilsDate = 0, System.DBNull.Value, Me.HundiDateLowerThanBilsDate)
                .Rows(0).Item("OCCComputerValueChange") = IIf(Me.OCCComputerValueChange = 0, System.DBNull.Value, Me.OCCComputerValueChange)
                .Rows(0).Item("OBCComputerValueChange") = IIf(Me.OBCComputerValueChange = 0, System.DBNull.Value, Me.OBCComputerValueChange)
                .Rows(0).Item("PurchasePostdatedChq") = IIf(Me.PurchasePostdatedChq = 0, System.DBNull.Value, Me.PurchasePostdatedChq)
                .Rows(0).Item("CreditIntOCCReceiveLate") = IIf(Me.CreditIntOCCReceiveLate = 0, System.DBNull.Value, Me.CreditIntOCCReceiveLate)
                .Rows(0).Item("CreditIntRate") = IIf(Me.CreditIntRate = 0, System.DBNull.Value, Me.CreditIntRate)
                .Rows(0).Item("CreditPLAcno") = IIf(Me.CreditPLAcno = 0, System.DBNull.Value, Me.CreditPLAcno)
                .Rows(0).Item("CreditIntAfterDays") = IIf(Me.CreditIntAfterDays = 0, System.DBNull.Value, Me.CreditIntAfterDays)
            End With
        Catch ex As Exception
            ' Failures such as a missing column or a value the column type rejects surface here,
            ' wrapped with the name FillRs.
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the settings table through dBillsGenCtrl, passing an empty string, and fills the
    ''' properties from row 0. It returns True only when at least one row came back. On an empty
    ''' table the properties keep their current values, the result stays at the default False, and
    ''' rsMain still holds the empty table, ready for a later Insert.
    ''' </summary>
    Public Function GetRecord() As Boolean
        Try
            Dim db As New dBillsGenCtrl
            rsMain = db.GetRecord("")
            ' Only the row count is checked, so when there are several rows every row after the
            ' first is ignored.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            Else
                'no records
            End If
            db = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values. The order matters: make sure a table exists, append a row
    ''' on Insert, log the differences while row 0 still holds the old values, and only then
    ''' overwrite row 0 and pass the table to dBillsGenCtrl. UpdateMode is ByRef but is only read
    ''' here. The result is whatever dBillsGenCtrl.InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim db As New dBillsGenCtrl
            ' GetRecord replaces this placeholder with the table it fetches. If that table has
            ' rows, FillProperties also overwrites any property values set before this call with
            ' the stored ones.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord()
            End If
            ' On Insert a blank row is appended at the end of rsMain. FillRs writes row 0, which
            ' is this new row only when the table was empty before.
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim row As DataRow
                row = rsMain.NewRow
                rsMain.Rows.Add(row)
            End If
            ' This must run before FillRs. RecordChanges compares the properties with row 0, and
            ' once FillRs has run both sides are equal, so nothing would be logged.
            If AddEdit = AcAddEditEnum.Modify Then
                RecordChanges()
            End If
            FillRs()
            Dim ret As Boolean
            ' The whole table, including any appended row, goes to the data layer in a single
            ' call.
            ret = db.InsertUpdateRecord(rsMain)
            db = Nothing
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Draws the next ChangeHistoryBatchID from bRunningNumbers. Each call uses up a new number, so
    ''' RecordChanges calls it once and reuses the result for every entry of one save. The
    ''' bRunningNumbers instance is created before the Try, so a failure there reaches the caller
    ''' without being wrapped.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim rn As New bRunningNumbers
        Try
            GetCorrectionBatchID = rn.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes one change-history entry for each setting whose value in row 0 differs from its
    ''' property, all under one batch number and one working date. Old values are read with the same
    ''' NULL-to-0 rule as FillProperties. For example, a stored ICCBookingInBatch of 1 against a
    ''' property of 0 logs old "1" and new "0", while a stored NULL against a property of 0 logs
    ''' nothing.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim actDate As Object
            Dim intBillsPurchaseOld As Short
            Dim cCtrl As bChangeHistory
            Dim PrintACOld As Short
            Dim ICCAdviceNoGenerateOld, ICCTypewiseRemittanceOld, ICCBookingInBatchOld As Short
            Dim OCCAcknowledgementPrintingOld, LRDateLowerThanBillDateOld As Short
            Dim HundiDateLowerThanBilsDateOld, OCCComputerValueChangeOld, OBCComputerValueChangeOld As Short
            Dim PurchasePostdatedChqOld, CreditIntOCCReceiveLateOld As Short
            Dim CreditIntRateOld As Decimal
            Dim CreditPLAcnoOld As Integer
            Dim CreditIntAfterDaysOld As Short
            ' The same ModuleID is used to fetch the working date and is recorded as the module of
            ' every entry.
            Dim ModuleID As Short = 9999
            ' Sent through Val(CStr(AccountNo)), which turns the Short 1 into the Double 1 for
            ' AddChanges.
            Dim AccountNo As Short = 1

            ' Fetched once before any comparison, so every entry of this save carries the same
            ' date.
            actDate = FetchWorkingDate(ModuleID)
            ' A batch number is drawn even when no setting turns out to differ, so a save with no
            ' changes still uses one up.
            iBatchID = GetCorrectionBatchID()
            ' These values are captured before FillRs overwrites row 0. A stored value too large
            ' for a Short raises an overflow here, just as it does in FillProperties.
            With rsMain
                ICCAdviceNoGenerateOld = IIf(IsDBNull(.Rows(0).Item("ICCAdviceNoGenerate")) = True, 0, .Rows(0).Item("ICCAdviceNoGenerate"))
                ICCTypewiseRemittanceOld = IIf(IsDBNull(.Rows(0).Item("ICCTypewiseRemittance")) = True, 0, .Rows(0).Item("ICCTypewiseRemittance"))
                ICCBookingInBatchOld = IIf(IsDBNull(.Rows(0).Item("ICCBookingInBatch")) = True, 0, .Rows(0).Item("ICCBookingInBatch"))
                OCCAcknowledgementPrintingOld = IIf(IsDBNull(.Rows(0).Item("OCCAcknowledgementPrinting")) = True, 0, .Rows(0).Item("OCCAcknowledgementPrinting"))
                ' Stored as intBillsPurchaseOld but compared with the IntDuringBillsPurchase
                ' property further down.
                intBillsPurchaseOld = IIf(IsDBNull(.Rows(0).Item("IntDuringBillsPurchase")) = True, 0, .Rows(0).Item("IntDuringBillsPurchase"))
                LRDateLowerThanBillDateOld = IIf(IsDBNull(.Rows(0).Item("LRDateLowerThanBillDate")) = True, 0, .Rows(0).Item("LRDateLowerThanBillDate"))
                HundiDateLowerThanBilsDateOld = IIf(IsDBNull(.Rows(0).Item("HundiDateLowerThanBilsDate")) = True, 0, .Rows(0).Item("HundiDateLowerThanBilsDate"))
                OCCComputerValueChangeOld = IIf(IsDBNull(.Rows(0).Item("OCCComputerValueChange")) = True, 0, .Rows(0).Item("OCCComputerValueChange"))
                OBCComputerValueChangeOld = IIf(IsDBNull(.Rows(0).Item("OBCComputerValueChange")) = True, 0, .Rows(0).Item("OBCComputerValueChange"))
                PurchasePostdatedChqOld = IIf(IsDBNull(.Rows(0).Item("PurchasePostdatedChq")) = True, 0, .Rows(0).Item("PurchasePostdatedChq"))
                CreditIntOCCReceiveLateOld = IIf(IsDBNull(.Rows(0).Item("CreditIntOCCReceiveLate")) = True, 0, .Rows(0).Item("CreditIntOCCReceiveLate"))
                CreditIntRateOld = IIf(IsDBNull(.Rows(0).Item("CreditIntRate")) = True, 0, .Rows(0).Item("CreditIntRate"))
                CreditPLAcnoOld = IIf(IsDBNull(.Rows(0).Item("CreditPLAcno")) = True, 0, .Rows(0).Item("CreditPLAcno"))
                CreditIntAfterDaysOld = IIf(IsDBNull(.Rows(0).Item("CreditIntAfterDays")) = True, 0, .Rows(0).Item("CreditIntAfterDays"))

            End With
            ' A single bChangeHistory instance collects every entry of this save.
            cCtrl = New bChangeHistory

            ' Each block below follows the same pattern: set bDataChanged, then log the field
            ' name, the old and new values as text with readable labels, the working date and
            ' LastCorrectionOpr. The remaining arguments are the same constants in all fourteen
            ' calls.
            If ICCAdviceNoGenerateOld <> Me.ICCAdviceNoGenerate Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "ICCAdviceNoGenerate", CStr(ICCAdviceNoGenerateOld), "Old ICCAdviceNoGenerate: " & CStr(ICCAdviceNoGenerateOld), _
                          CStr(Me.ICCAdviceNoGenerate), "New ICCAdviceNoGenerate: " & CStr(Me.ICCAdviceNoGenerate), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If ICCTypewiseRemittanceOld <> Me.ICCTypewiseRemittance Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "ICCTypewiseRemittance", CStr(ICCTypewiseRemittanceOld), "Old ICCTypewiseRemittance : " & CStr(ICCTypewiseRemittanceOld), _
                          CStr(Me.ICCTypewiseRemittance), "New ICCTypewiseRemittance : " & CStr(Me.ICCTypewiseRemittance), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If ICCBookingInBatchOld <> Me.ICCBookingInBatch Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "ICCBookingInBatch", CStr(ICCBookingInBatchOld), "Old ICCBookingInBatch : " & CStr(ICCBookingInBatchOld), _
                          CStr(Me.ICCBookingInBatch), "New ICCBookingInBatch : " & CStr(Me.ICCBookingInBatch), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If OCCAcknowledgementPrintingOld <> Me.OCCAcknowledgementPrinting Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "OCCAcknowledgementPrinting", CStr(OCCAcknowledgementPrintingOld), "Old OCCAcknowledgementPrinting : " & CStr(OCCAcknowledgementPrintingOld), _
                          CStr(Me.OCCAcknowledgementPrinting), "New OCCAcknowledgementPrinting : " & CStr(Me.OCCAcknowledgementPrinting), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If intBillsPurchaseOld <> Me.IntDuringBillsPurchase Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "IntDuringBillsPurchase", CStr(intBillsPurchaseOld), "Old IntDuringBillsPurchase : " & CStr(intBillsPurchaseOld), _
                          CStr(Me.IntDuringBillsPurchase), "New IntDuringBillsPurchase : " & CStr(Me.IntDuringBillsPurchase), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If LRDateLowerThanBillDateOld <> Me.LRDateLowerThanBillDate Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "LRDateLowerThanBillDate", CStr(LRDateLowerThanBillDateOld), "Old LRDateLowerThanBillDate : " & CStr(LRDateLowerThanBillDateOld), _
                          CStr(Me.LRDateLowerThanBillDate), "New LRDateLowerThanBillDate : " & CStr(Me.LRDateLowerThanBillDate), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If HundiDateLowerThanBilsDateOld <> Me.HundiDateLowerThanBilsDate Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "HundiDateLowerThanBilsDate", CStr(HundiDateLowerThanBilsDateOld), "Old HundiDateLowerThanBilsDate : " & CStr(HundiDateLowerThanBilsDateOld), _
                          CStr(Me.HundiDateLowerThanBilsDate), "New HundiDateLowerThanBilsDate : " & CStr(Me.HundiDateLowerThanBilsDate), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If OCCComputerValueChangeOld <> Me.OCCComputerValueChange Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "OCCComputerValueChange", CStr(OCCComputerValueChangeOld), "Old OCCComputerValueChange : " & CStr(OCCComputerValueChangeOld), _
                          CStr(Me.OCCComputerValueChange), "New OCCComputerValueChange : " & CStr(Me.OCCComputerValueChange), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If OBCComputerValueChangeOld <> Me.OBCComputerValueChange Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "OBCComputerValueChange", CStr(OBCComputerValueChangeOld), "Old OBCComputerValueChange : " & CStr(OBCComputerValueChangeOld), _
                          CStr(Me.OBCComputerValueChange), "New OBCComputerValueChange : " & CStr(Me.OBCComputerValueChange), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If PurchasePostdatedChqOld <> Me.PurchasePostdatedChq Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "PurchasePostdatedChq", CStr(PurchasePostdatedChqOld), "Old PurchasePostdatedChq : " & CStr(PurchasePostdatedChqOld), _
                          CStr(Me.PurchasePostdatedChq), "New PurchasePostdatedChq : " & CStr(Me.PurchasePostdatedChq), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            If CreditIntOCCReceiveLateOld <> Me.CreditIntOCCReceiveLate Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "CreditIntOCCReceiveLate", CStr(CreditIntOCCReceiveLateOld), "Old CreditIntOCCReceiveLate : " & CStr(CreditIntOCCReceiveLateOld), _
                          CStr(Me.CreditIntOCCReceiveLate), "New CreditIntOCCReceiveLate : " & CStr(Me.CreditIntOCCReceiveLate), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            ' Decimal comparison, so 7.50 and 7.5 count as equal and log nothing. CStr formats
            ' both values using the current culture.
            If CreditIntRateOld <> Me.CreditIntRate Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "CreditIntRate", CStr(CreditIntRateOld), "Old CreditIntRate : " & CStr(CreditIntRateOld), _
                          CStr(Me.CreditIntRate), "New CreditIntRate : " & CStr(Me.CreditIntRate), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            ' Integer comparison. A NULL column against a 0 property logs nothing, which matches
            ' FillRs, since that would store NULL anyway.
            If CreditPLAcnoOld <> Me.CreditPLAcno Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "CreditPLAcno", CStr(CreditPLAcnoOld), "Old CreditPLAcno : " & CStr(CreditPLAcnoOld), _
                          CStr(Me.CreditPLAcno), "New CreditPLAcno : " & CStr(Me.CreditPLAcno), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
            ' Last of the fourteen checks. When no block fires, no entry is added, but iBatchID
            ' still holds the number drawn above.
            If CreditIntAfterDaysOld <> Me.CreditIntAfterDays Then
                bDataChanged = True
                cCtrl.AddChanges _
                         (ModuleID, iBatchID, "BillsGenCtrl", "CreditIntAfterDays", CStr(CreditIntAfterDaysOld), "Old CreditIntAfterDays : " & CStr(CreditIntAfterDaysOld), _
                          CStr(Me.CreditIntAfterDays), "New CreditIntAfterDays : " & CStr(Me.CreditIntAfterDays), 1, 0, _
                         actDate, LastCorrectionOpr, 0, _
                         0, 0, System.DBNull.Value, PrintACOld, 0.0, Val(CStr(AccountNo)), Nothing)
            End If
        Catch ex As Exception
            ' If any AddChanges call throws, the remaining settings are not compared, and
            ' InsertUpdateRecord rethrows before FillRs and the save run.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
