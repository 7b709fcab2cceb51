' Holds one clearing-detail record for a transaction in typed properties and moves it to and from
' a DataTable supplied by CBSData.dTrnClgDetails. GetRecord loads the table for a branch, date and
' auto id and copies its first row into the properties, turning DB nulls into 0 or an empty
' string. InsertUpdateRecord writes the properties back into the first row, turning zero and empty
' values into DB nulls, and hands the table to the data layer to save. The table and row stay in
' fields between calls, so an update after GetRecord rewrites the loaded row. Dispose clears and
' releases the table.
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTrnClgDetails : Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon : Implements IDisposable
    ''' <summary>
    ''' Passed with each method name to LANVOVEXError when an exception is rethrown.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnClgDetails"

    Private disposed As Boolean = False

    ''' <summary>
    ''' The date fields are Object so they can hold DBNull.Value or Nothing as well as a date.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarClearingtype As Int16
    Private mvarBankCode As Integer
    Private mvarBranch As String
    Private mvarCreditMultiIndicator As Int16
    Private mvarMarking As Int16
    Private mvarReturnIndicator As Int16
    Private mvarReturnCharges As Decimal
    Private mvarBookingDate As Object
    Private mvarCreditDate As Object
    Private mvarLocalHome As Int16


    ''' <summary>
    ''' Only row 0 of this table is ever read or written by this class.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property TrnAuto() As Integer
        Get
            TrnAuto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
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

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property ClearingType() As Int16
        Get
            ClearingType = mvarClearingtype
        End Get
        Set(ByVal Value As Int16)
            mvarClearingtype = Value
        End Set
    End Property

    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
        End Set
    End Property

    Public Property Branch() As String
        Get
            Branch = mvarBranch
        End Get
        Set(ByVal Value As String)
            mvarBranch = Value
        End Set
    End Property

    Public Property CreditMultiIndicator() As Int16
        Get
            CreditMultiIndicator = mvarCreditMultiIndicator
        End Get
        Set(ByVal Value As Int16)
            mvarCreditMultiIndicator = Value
        End Set
    End Property

    Public Property Marking() As Int16
        Get
            Marking = mvarMarking
        End Get
        Set(ByVal Value As Int16)
            mvarMarking = Value
        End Set
    End Property

    Public Property ReturnIndicator() As Int16
        Get
            ReturnIndicator = mvarReturnIndicator
        End Get
        Set(ByVal Value As Int16)
            mvarReturnIndicator = Value
        End Set
    End Property

    Public Property ReturnCharges() As Decimal
        Get
            ReturnCharges = mvarReturnCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarReturnCharges = Value
        End Set
    End Property

    Public Property BookingDate() As Object
        Get
            BookingDate = mvarBookingDate
        End Get
        Set(ByVal Value As Object)
            mvarBookingDate = Value
        End Set
    End Property

    Public Property CreditDate() As Object
        Get
            CreditDate = mvarCreditDate
        End Get
        Set(ByVal Value As Object)
            mvarCreditDate = Value
        End Set
    End Property

    Public Property LocalHome() As Int16
        Get
            LocalHome = mvarLocalHome
        End Get
        Set(ByVal Value As Int16)
            mvarLocalHome = Value
        End Set
    End Property
    ''' <summary>
    ''' Needs at least one row in rsMain; GetRecord checks this before calling. The column "Type"
    ''' maps to ClearingType.
    ''' </summary>
    Private Sub FillProperties()
        Try
            TrnAuto = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")), System.DBNull.Value, rsMain.Rows(0)("TrnDate"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            ClearingType = IIf(IsDBNull(rsMain.Rows(0)("Type")), 0, rsMain.Rows(0)("Type"))
            BankCode = IIf(IsDBNull(rsMain.Rows(0)("BankCode")), 0, rsMain.Rows(0)("BankCode"))
            Branch = IIf(IsDBNull(rsMain.Rows(0)("Branch")), "", rsMain.Rows(0)("Branch"))
            CreditMultiIndicator = IIf(IsDBNull(rsMain.Rows(0)("CreditMultiIndicator")), 0, rsMain.Rows(0)("CreditMultiIndicator"))
            Marking = IIf(IsDBNull(rsMain.Rows(0)("Marking")), 0, rsMain.Rows(0)("Marking"))
            ReturnIndicator = IIf(IsDBNull(rsMain.Rows(0)("ReturnIndicator")), 0, rsMain.Rows(0)("ReturnIndicator"))
            ReturnCharges = IIf(IsDBNull(rsMain.Rows(0)("ReturnCharges")), 0, rsMain.Rows(0)("ReturnCharges"))
            ' Copied as they are, so a null column leaves DBNull.Value in the property rather than
            ' Nothing.
            BookingDate = rsMain.Rows(0)("BookingDate")
            CreditDate = rsMain.Rows(0)("CreditDate")
            LocalHome = IIf(IsDBNull(rsMain.Rows(0)("LocalHome")), 0, rsMain.Rows(0)("LocalHome"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Reverses FillProperties: zero or empty values become DBNull, so a stored null and a stored 0
    ''' read back the same. For example BankCode 0 is saved as null and reloads as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("Auto") = IIf(TrnAuto = 0, System.DBNull.Value, TrnAuto)
            dr("TrnDate") = TrnDate
            dr("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
            ' Type is written unchanged, so a ClearingType of 0 is stored as 0, not null.
            dr("Type") = ClearingType
            dr("BankCode") = IIf(BankCode = 0, System.DBNull.Value, BankCode)
            dr("Branch") = IIf(Branch = "", System.DBNull.Value, Branch)
            ' Both branches give the same value, so this column never receives DBNull from here.
            dr("CreditMultiIndicator") = IIf(CreditMultiIndicator = 0, 0, CreditMultiIndicator)
            dr("Marking") = IIf(Marking = 0, System.DBNull.Value, Marking)
            dr("ReturnIndicator") = IIf(ReturnIndicator = 0, System.DBNull.Value, ReturnIndicator)
            dr("ReturnCharges") = IIf(ReturnCharges = 0, System.DBNull.Value, ReturnCharges)
            ' Only Nothing becomes DBNull; a DBNull.Value loaded by FillProperties already passes
            ' through unchanged.
            dr("BookingDate") = IIf(IsNothing(BookingDate) = True, System.DBNull.Value, BookingDate)
            dr("CreditDate") = IIf(IsNothing(CreditDate) = True, System.DBNull.Value, CreditDate)
            dr("LocalHome") = IIf(LocalHome = 0, DBNull.Value, LocalHome)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False when nothing matches. rsMain is still replaced by the empty table, and the
    ''' properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer,
                        ByVal TDate As Date,
                        ByVal AutoID As Integer) As Boolean
        Dim myData As CBSData.dTrnClgDetails

        Try
            myData = New CBSData.dTrnClgDetails
            rsMain = myData.GetRecord(BranchID, _
                                 TDate, _
                                 AutoID, "")
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If

            FillProperties()
            GetRecord = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            ' Only the data-layer object is dropped; the table it returned stays in rsMain.
            myData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is only read here. The result is whatever the data layer's save returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim myData As CBSData.dTrnClgDetails

        Try
            myData = New CBSData.dTrnClgDetails

            ' Or evaluates both conditions. A new row is added when no table is held yet or the
            ' save is not an update of the held row (a voucher saved again adds its own row).
            If rsMain Is Nothing Or UpdateMode <> DataUpdateEnum.Update Then
                ' CDate throws if TrnDate is DBNull or not a date, and the error is wrapped below.
                ' The new row goes in at index 0 because FillRs always writes Rows(0), so it fills
                ' this row rather than any row the query returned.
                rsMain = myData.GetRecord(BranchCode, CDate(TrnDate), 0, "")
                dr = rsMain.NewRow()
                rsMain.Rows.InsertAt(dr, 0)
            End If
            FillRs()
            ' The whole table is passed, so the data layer sees both the new or changed row and
            ' any other rows loaded with it.
            InsertUpdateRecord = myData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            myData = Nothing
        End Try
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag turns repeat calls into no-ops. The disposing argument is not consulted,
    ''' so both paths release the table.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True
            If Not (rsMain Is Nothing) Then
                ' Rows.Count is used as a Boolean here, so any nonzero count clears the rows
                ' before the table is disposed.
                If rsMain.Rows.Count Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            rsMain = Nothing
            dr = Nothing
        End If
    End Sub
End Class
