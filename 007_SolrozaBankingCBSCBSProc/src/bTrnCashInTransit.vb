' Wraps one cash-in-transit row for the business layer: its column values live in private fields
' exposed as properties, and the row itself is kept in the DataTable rsMain. GetRecord and
' GetRecordByCashierAuto ask dTrnCashInTransit for a table, keep it in rsMain and copy row 0 into
' the fields through FillProperties. InsertUpdateRecord goes the other way: FillRs copies the
' fields into row 0, the table is passed to the data layer, and on success the fields are reloaded
' from that row. Because rsMain is shared between these calls, an update needs a lookup first,
' while an insert fetches its own table. The list and gateway-status methods pass their arguments
' straight to the data layer and only wrap errors.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSExcepHandler


Public Class bTrnCashInTransit
    Inherits BusinessCommon : Implements IDisposable

    ''' <summary>
    ''' Set on the first Dispose call so that later calls skip the cleanup.
    ''' </summary>
    Private disposed As Boolean = False
    Private Const g_modName As String = "bTrnCashInTransit"

    ''' <summary>
    ''' Backs AutoID; FillRs writes 0 here as NULL, so a record being inserted carries no Auto value
    ''' until the save and the reload in InsertUpdateRecord.
    ''' </summary>
    Private mvarAuto As Integer

    Private mvarTrnDate As Date
    Private mvarBranchCode As Integer
    Private mvarRemBrCode As Integer
    Private mvarAcNo As Double
    Private mvarCrDr As Short
    Private mvarAmount As Decimal
    Private mvarParticulars As String
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarVoucherType As Short
    Private mvarVoucherTakenFrom As Short
    Private mvarCreditAmount As Decimal
    Private mvarBeneficiaryName As String
    Private mvarReferenceNumber As Double
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarSendToBranch As Short
    Private mvarRecdByBranch As Short
    Private mvarStatus As Short
    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal
    Private mvarRefCashierAuto As Integer
    Private mvarRefDailyAutoNo As Integer
    Private mvarRefDailyDate As Date
    Private mvarCancelRefAuto As Integer
    ''' <summary>
    ''' Held as Object, unlike the other dates, so the CancelRefDate getter converts it with CDate;
    ''' while nothing has been assigned it reads back as the default Date.
    ''' </summary>
    Private mvarCancelRefDate As Object
    Private mvarRemitterName As String
    Private mvarSendToGateway As Short
    Public OrgTrnAuto As Integer
    Public OrgTrnDate As Date
    Public OrgBranchCode As Integer
    Public OrgCancelAutoNo As Integer
    Public OrgCancelRefDate As Date

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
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
    Public Property RemBrCode() As Integer
        Get
            RemBrCode = mvarRemBrCode
        End Get
        Set(ByVal Value As Integer)
            mvarRemBrCode = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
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
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property
    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property
    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property
    Public Property VoucherType() As Short
        Get
            VoucherType = mvarVoucherType
        End Get
        Set(ByVal Value As Short)
            mvarVoucherType = Value
        End Set
    End Property
    Public Property VoucherTakenFrom() As Short
        Get
            VoucherTakenFrom = mvarVoucherTakenFrom
        End Get
        Set(ByVal Value As Short)
            mvarVoucherTakenFrom = Value
        End Set
    End Property
    Public Property CreditAmount() As Decimal
        Get
            CreditAmount = mvarCreditAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditAmount = Value
        End Set
    End Property
    Public Property BeneficiaryName() As String
        Get
            BeneficiaryName = mvarBeneficiaryName
        End Get
        Set(ByVal Value As String)
            mvarBeneficiaryName = Value
        End Set
    End Property
    Public Property ReferenceNumber() As Double
        Get
            ReferenceNumber = mvarReferenceNumber
        End Get
        Set(ByVal Value As Double)
            mvarReferenceNumber = Value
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
    Public Property SendToBranch() As Short
        Get
            SendToBranch = mvarSendToBranch
        End Get
        Set(ByVal Value As Short)
            mvarSendToBranch = Value
        End Set
    End Property
    Public Property RecdByBranch() As Short
        Get
            RecdByBranch = mvarRecdByBranch
        End Get
        Set(ByVal Value As Short)
            mvarRecdByBranch = Value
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
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property
    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property
    Public Property RefCashierAuto() As Integer
        Get
            RefCashierAuto = mvarRefCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarRefCashierAuto = Value
        End Set
    End Property
    Public Property RefDailyAutoNo() As Integer
        Get
            RefDailyAutoNo = mvarRefDailyAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarRefDailyAutoNo = Value
        End Set
    End Property
    Public Property RefDailyDate() As Date
        Get
            RefDailyDate = mvarRefDailyDate
        End Get
        Set(ByVal Value As Date)
            mvarRefDailyDate = Value
        End Set
    End Property
    Public Property CancelRefAuto() As Integer
        Get
            CancelRefAuto = mvarCancelRefAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCancelRefAuto = Value
        End Set
    End Property
    Public Property CancelRefDate() As Date
        Get
            ' CDate of Nothing yields the default Date, the same value FillProperties and FillRs
            ' treat as "no date".
            CancelRefDate = CDate(mvarCancelRefDate)
        End Get
        Set(ByVal Value As Date)
            mvarCancelRefDate = Value
        End Set
    End Property
    Public Property RemitterName() As String
        Get
            RemitterName = mvarRemitterName
        End Get
        Set(ByVal Value As String)
            mvarRemitterName = Value
        End Set
    End Property

    Public Property SendToGateway() As Short
        Get
            SendToGateway = mvarSendToGateway
        End Get
        Set(ByVal Value As Short)
            mvarSendToGateway = Value
        End Set
    End Property

    Public Property NameOfPersonSentBy() As String
        Get
            NameOfPersonSentBy = mvarNameOfPersonSentBy
        End Get
        Set(ByVal Value As String)
            mvarNameOfPersonSentBy = Value
        End Set
    End Property
    Public Property VehicleDetails() As String
        Get
            VehicleDetails = mvarVehicleDetails
        End Get
        Set(ByVal Value As String)
            mvarVehicleDetails = Value
        End Set
    End Property
    Public Property SentTime() As Date

        Get
            SentTime = mvarSentTime
        End Get
        Set(ByVal value As Date)
            mvarSentTime = value
        End Set
    End Property
    Public Property NameOfPersonSentTo() As String
        Get
            NameOfPersonSentTo = mvarNameOfPersonSentTo
        End Get
        Set(ByVal Value As String)
            mvarNameOfPersonSentTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing fields for the four properties above; being public, callers can set them directly,
    ''' which has the same effect as going through the properties.
    ''' </summary>
    Public mvarNameOfPersonSentBy As String
    Public mvarVehicleDetails As String
    Public mvarSentTime As Date
    Public mvarNameOfPersonSentTo As String

    ''' <summary>
    ''' Holds the table from the last lookup. FillProperties and FillRs only ever touch Rows(0), so
    ''' both need at least one row, and indexing an empty row collection throws.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' The row added by InsertUpdateRecord in insert mode; kept only so Dispose can release it.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields, mapping each NULL column to 0, an empty string or
    ''' the default Date. For example, a NULL Status loads as 0, and FillRs then writes 0 back as
    ''' NULL, so a load followed by a save keeps NULLs as NULLs.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            ' IIf evaluates both branches and returns Object, and the assignment converts that to
            ' the property's type, so a column value that does not fit the type (such as a large
            ' number into a Short property) throws here.
            AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), CDate(Nothing), .Rows(0).Item("TrnDate"))
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            RemBrCode = IIf(IsDBNull(.Rows(0).Item("RemBrCode")), 0, .Rows(0).Item("RemBrCode"))
            AcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
            CrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, .Rows(0).Item("CrDr"))
            Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
            Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
            ScrollID = IIf(IsDBNull(.Rows(0).Item("ScrollID")), 0, .Rows(0).Item("ScrollID"))
            TDBatchNumber = IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")), 0, .Rows(0).Item("TDBatchNumber"))
            VoucherType = IIf(IsDBNull(.Rows(0).Item("VoucherType")), 0, .Rows(0).Item("VoucherType"))
            VoucherTakenFrom = IIf(IsDBNull(.Rows(0).Item("VoucherTakenFrom")), 0, .Rows(0).Item("VoucherTakenFrom"))
            CreditAmount = IIf(IsDBNull(.Rows(0).Item("CreditAmount")), 0, .Rows(0).Item("CreditAmount"))
            BeneficiaryName = IIf(IsDBNull(.Rows(0).Item("BeneficiaryName")), "", .Rows(0).Item("BeneficiaryName"))
            ReferenceNumber = IIf(IsDBNull(.Rows(0).Item("ReferenceNumber")), 0, .Rows(0).Item("ReferenceNumber"))
            OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            SendToBranch = IIf(IsDBNull(.Rows(0).Item("SendToBranch")), 0, .Rows(0).Item("SendToBranch"))
            RecdByBranch = IIf(IsDBNull(.Rows(0).Item("RecdByBranch")), 0, .Rows(0).Item("RecdByBranch"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
            CurrencyRate = IIf(IsDBNull(.Rows(0).Item("CurrencyRate")), 0, .Rows(0).Item("CurrencyRate"))
            CurrencyAmount = IIf(IsDBNull(.Rows(0).Item("CurrencyAmount")), 0, .Rows(0).Item("CurrencyAmount"))
            RefCashierAuto = IIf(IsDBNull(.Rows(0).Item("RefCashierAuto")), 0, .Rows(0).Item("RefCashierAuto"))
            RefDailyAutoNo = IIf(IsDBNull(.Rows(0).Item("RefDailyAutoNo")), 0, .Rows(0).Item("RefDailyAutoNo"))
            RefDailyDate = IIf(IsDBNull(.Rows(0).Item("RefDailyDate")), CDate(Nothing), .Rows(0).Item("RefDailyDate"))
            CancelRefAuto = IIf(IsDBNull(.Rows(0).Item("CancelRefAuto")), 0, .Rows(0).Item("CancelRefAuto"))
            CancelRefDate = IIf(IsDBNull(.Rows(0).Item("CancelRefDate")), CDate(Nothing), .Rows(0).Item("CancelRefDate"))
            RemitterName = IIf(IsDBNull(.Rows(0).Item("RemitterName")), "", .Rows(0).Item("RemitterName"))
            ' Assigns the backing fields directly for the last five columns; the result is the
            ' same as going through their properties.
            mvarSendToGateway = IIf(IsDBNull(.Rows(0).Item("SendToGateway")), 0, .Rows(0).Item("SendToGateway"))
            mvarNameOfPersonSentBy = IIf(IsDBNull(.Rows(0).Item("NameOfPersonSentBy")), "", .Rows(0).Item("NameOfPersonSentBy"))
            mvarVehicleDetails = IIf(IsDBNull(.Rows(0).Item("VehicleDetails")), "", .Rows(0).Item("VehicleDetails"))
            ' SentTime is read through GetDateFromDB instead of the IsDBNull pattern, so how a
            ' NULL here is handled depends on that helper.
            mvarSentTime = GetDateFromDB(.Rows(0).Item("SentTime"))
            mvarNameOfPersonSentTo = IIf(IsDBNull(.Rows(0).Item("NameOfPersonSentTo")), "", .Rows(0).Item("NameOfPersonSentTo"))

        End With
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: each field goes into row 0, and 0, an empty string or the default
    ''' Date becomes DBNull. A value that really is zero, such as an Amount of 0, is therefore
    ''' stored as NULL and reads back as 0.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            ' AutoID 0 becomes NULL, which is the state of a row being inserted before the data
            ' layer saves it.
            .Rows(0).Item("Auto") = IIf(AutoID = 0, DBNull.Value, AutoID)
            .Rows(0).Item("TrnDate") = IIf(TrnDate = CDate(Nothing), DBNull.Value, TrnDate)
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0).Item("RemBrCode") = IIf(RemBrCode = 0, DBNull.Value, RemBrCode)
            .Rows(0).Item("Acno") = IIf(AcNo = 0, DBNull.Value, AcNo)
            .Rows(0).Item("CrDr") = IIf(CrDr = 0, DBNull.Value, CrDr)
            .Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            .Rows(0).Item("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            .Rows(0).Item("ScrollID") = IIf(ScrollID = 0, DBNull.Value, ScrollID)
            .Rows(0).Item("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
            .Rows(0).Item("VoucherType") = IIf(VoucherType = 0, DBNull.Value, VoucherType)
            .Rows(0).Item("VoucherTakenFrom") = IIf(VoucherTakenFrom = 0, DBNull.Value, VoucherTakenFrom)
            .Rows(0).Item("CreditAmount") = IIf(CreditAmount = 0, DBNull.Value, CreditAmount)
            .Rows(0).Item("BeneficiaryName") = IIf(BeneficiaryName = "", DBNull.Value, BeneficiaryName)
            .Rows(0).Item("ReferenceNumber") = IIf(ReferenceNumber = 0, DBNull.Value, ReferenceNumber)
            .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0).Item("SendToBranch") = IIf(SendToBranch = 0, DBNull.Value, SendToBranch)
            .Rows(0).Item("RecdByBranch") = IIf(RecdByBranch = 0, DBNull.Value, RecdByBranch)
            .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0).Item("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
            .Rows(0).Item("CurrencyRate") = IIf(CurrencyRate = 0, DBNull.Value, CurrencyRate)
            .Rows(0).Item("CurrencyAmount") = IIf(CurrencyAmount = 0, DBNull.Value, CurrencyAmount)
            .Rows(0).Item("RefCashierAuto") = IIf(RefCashierAuto = 0, DBNull.Value, RefCashierAuto)
            .Rows(0).Item("RefDailyAutoNo") = IIf(RefDailyAutoNo = 0, DBNull.Value, RefDailyAutoNo)
            .Rows(0).Item("RefDailyDate") = IIf(RefDailyDate = CDate(Nothing), DBNull.Value, RefDailyDate)
            .Rows(0).Item("CancelRefAuto") = IIf(CancelRefAuto = 0, DBNull.Value, CancelRefAuto)
            ' CancelRefDate is compared against CDate(Nothing), the value its getter returns when
            ' the Object field is unset, so an unset cancel date goes out as NULL.
            .Rows(0).Item("CancelRefDate") = IIf(CancelRefDate = CDate(Nothing), DBNull.Value, CancelRefDate)
            .Rows(0).Item("RemitterName") = IIf(RemitterName = "", DBNull.Value, RemitterName)
            ' Written as stored, without the zero-to-NULL mapping the other columns get, so a
            ' SendToGateway of 0 is saved as 0.
            .Rows(0).Item("SendToGateway") = mvarSendToGateway
            .Rows(0).Item("NameOfPersonSentBy") = IIf(NameOfPersonSentBy = "", DBNull.Value, NameOfPersonSentBy)
            .Rows(0).Item("VehicleDetails") = IIf(VehicleDetails = "", DBNull.Value, VehicleDetails)
            ' SentTime goes through GetDateForDB, matching the GetDateFromDB call used when
            ' loading.
            .Rows(0).Item("SentTime") = GetDateForDB(SentTime)
            .Rows(0).Item("NameOfPersonSentTo") = IIf(NameOfPersonSentTo = "", DBNull.Value, NameOfPersonSentTo)

        End With
    End Sub


    ''' <summary>
    ''' Returns True only when the lookup finds a row, and then the properties hold that row;
    ''' otherwise the result stays False and the properties are not touched.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As Boolean
        Try
            Dim BrnDB As New dTrnCashInTransit
            ' rsMain is replaced even when no row comes back, so after a failed lookup an
            ' update-mode InsertUpdateRecord has an empty table to write into.
            rsMain = BrnDB.GetRecord(pAutoNo, pTrnDate, pBranchCode, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            BrnDB = Nothing
        Catch ex As Exception
            ' LANVOVEXError receives the method name and g_modName, so the rethrown error names where
            ' it came from.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' In insert mode a fresh table is fetched and a new row added; in update mode the table left
    ''' by the last lookup is reused. The properties are then written into row 0 and the table is
    ''' passed to the data layer, whose Boolean result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim BrnDB As New dTrnCashInTransit

            ' Or evaluates both operands, which is harmless here because the mode test does not
            ' depend on rsMain.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' The new DataTable is replaced at once by the table GetRecord returns; if that
                ' call finds a row, FillProperties also overwrites the fields already set by the
                ' caller.
                rsMain = New DataTable
                ' Looks up auto number 0 and branch 0 on the current TrnDate. The table that comes
                ' back supplies the column set that NewRow below builds its row from.
                GetRecord(0, mvarTrnDate, 0)
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' FillRs writes Rows(0), so this added row is the one it fills only when the
                ' lookup above returned no rows.
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            InsertUpdateRecord = BrnDB.InsertUpdateRecord(rsMain)
            BrnDB = Nothing
            ' Reloads from row 0 after a successful save, so the properties show that row as it
            ' stands after the data layer has processed it.
            If InsertUpdateRecord Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes its arguments through unchanged and returns the data layer's table. Because BrnDB is
    ''' created before the Try, a failure while constructing it is not wrapped by LANVOVEXError.
    ''' </summary>
    Public Function GetListForRecdMarkingByBranch(ByVal pAcno As Double, ByVal pRemBranchCode As Integer, ByVal pTrnDate As Date, _
    ByVal pCurrencyCode As String, ByVal pInd As Short, ByVal pSendToGateway As Boolean, ByVal pTrnAmount As Decimal) As DataTable
        Dim BrnDB As New dTrnCashInTransit
        Try
            Return BrnDB.GetListForRecdMarkingByBranch(pAcno, pRemBranchCode, pTrnDate, pCurrencyCode, pInd, pSendToGateway, pTrnAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForRecdMarkingByBranch", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through that returns the data layer's Boolean; the record fields and rsMain are neither
    ''' read nor changed.
    ''' </summary>
    Public Function UpdateGatewayStatus(ByVal pInd As Short, ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, _
           ByVal pCancelAuto As Integer, ByVal pCancelDate As Date, ByVal pUpdateStatus As Boolean) As Boolean
        Try
            Dim BrnDB As New dTrnCashInTransit
            UpdateGatewayStatus = BrnDB.UpdateGatewayStatus(pInd, pAutoNo, pTrnDate, pBranchCode, pCancelAuto, pCancelDate, pUpdateStatus)
            BrnDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateGatewayStatus", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data layer's list query, with any error wrapped using this method's
    ''' name.
    ''' </summary>
    Public Function GetListToCancellEntries(ByVal pInd As Short, ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Decimal, _
                                            ByVal pTrnDate As Date, ByVal pCrDr As Short, ByVal pSendToGateway As Boolean) As DataTable
        Try
            Dim BrnDB As New dTrnCashInTransit
            Return BrnDB.GetListToCancellEntries(pInd, pBranchCode, pAcno, pAmount, pTrnDate, pCrDr, pSendToGateway)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToCancellEntries", g_modName)
        End Try
    End Function

#Region "Dispose Destructors"
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposing argument is not consulted; the same cleanup runs on every first call.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True
            If rsMain IsNot Nothing Then
                ' Rows are cleared before the table is disposed, so no caller still holding
                ' rsMain's rows gets them back through the table afterwards.
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
            dr = Nothing

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Same pattern as GetRecord but keyed on the cashier auto number, date and remitting branch
    ''' code. rsMain is replaced even when nothing is found, and the fields are loaded only when a
    ''' row is returned.
    ''' </summary>
    Public Function GetRecordByCashierAuto(ByVal pCashierAutoNo As Integer, ByVal pTrnDate As Date, ByVal pRemBrCode As Integer) As Boolean
        Try
            Dim BrnDB As New dTrnCashInTransit
            rsMain = BrnDB.GetRecordByCashierAuto(pCashierAutoNo, pTrnDate, pRemBrCode)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByCashierAuto = True
            End If
            BrnDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCashierAuto", g_modName)
        End Try
    End Function
End Class
