' Holds one locker transaction as properties and moves it between those properties and a DataTable
' supplied by dTrnLocker. GetRecord fetches the table by branch, date and auto number, and when a
' row comes back FillProperties copies row 0 into the fields. InsertUpdateRecord makes sure rsMain
' has a row, FillRs copies the fields back into row 0, and the table is handed to
' dTrnLocker.InsertUpdateRecord. rsMain is the state all three steps share, so updating an
' existing record needs a successful GetRecord first. Dispose clears and releases rsMain.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSUtility
Public Class bTrnLocker
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Passed to LANVOVEXError together with the method's name in every Catch block of this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnLocker"


    ''' <summary>
    ''' Set by the first Dispose call so that any later call does nothing.
    ''' </summary>
    Private disposed As Boolean = False

    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull when the column is null; FillRs writes it back
    ''' unchanged, and PeriodFrom and PeriodTo work the same way.
    ''' </summary>
    Private mvarTrnDate As Object 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarLockerType As String 'local copy
    Private mvarLockerNumber As Integer 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarPeriodFrom As Object 'local copy
    Private mvarPeriodTo As Object 'local copy
    Private mvarCurrencyCode As String 'local copy
    Private mvarCurrencyRate As Decimal 'local copy
    Private mvarCurrencyAmount As Decimal 'local copy
    Private mvarParticulars As String 'local copy
    Private mvarPenalAmount As Decimal 'local copy
    Private mvarServiceTaxAmount As Decimal 'local copy
    Private mvarStatus As Byte 'local copy
    ''' <summary>
    ''' Short, while the RentPeriod property is Integer, so a value outside the Short range raises
    ''' an overflow when the setter stores it.
    ''' </summary>
    Private mvarRentPeriod As Short 'local copy


    ''' <summary>
    ''' Table returned by dTrnLocker; only its row 0 is ever read or written, and it is kept until
    ''' Dispose.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; InsertUpdateRecord also uses it for the blank row it appends.
    ''' </summary>
    Private dr As DataRow
    Public Property Auto_Renamed() As Integer
        Get

            Auto_Renamed = mvarAuto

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

    Public Property LockerType() As String
        Get

            LockerType = mvarLockerType

        End Get
        Set(ByVal Value As String)


            mvarLockerType = Value

        End Set
    End Property

    Public Property LockerNumber() As Integer
        Get

            LockerNumber = mvarLockerNumber

        End Get
        Set(ByVal Value As Integer)


            mvarLockerNumber = Value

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

    Public Property PeriodFrom() As Object
        Get

            PeriodFrom = mvarPeriodFrom

        End Get
        Set(ByVal Value As Object)


            mvarPeriodFrom = Value

        End Set
    End Property

    Public Property PeriodTo() As Object
        Get

            PeriodTo = mvarPeriodTo

        End Get
        Set(ByVal Value As Object)


            mvarPeriodTo = Value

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

    Public Property Particulars() As String
        Get

            Particulars = mvarParticulars

        End Get
        Set(ByVal Value As String)


            mvarParticulars = Value

        End Set
    End Property

    Public Property PenalAmount() As Decimal
        Get

            PenalAmount = mvarPenalAmount

        End Get
        Set(ByVal Value As Decimal)


            mvarPenalAmount = Value

        End Set
    End Property

    Public Property Status() As Byte
        Get

            Status = mvarStatus

        End Get
        Set(ByVal Value As Byte)


            mvarStatus = Value

        End Set
    End Property

    Public Property ServiceTaxAmount() As Decimal
        Get

            ServiceTaxAmount = mvarServiceTaxAmount

        End Get
        Set(ByVal Value As Decimal)


            mvarServiceTaxAmount = Value

        End Set
    End Property

    Public Property RentPeriod() As Integer
        Get

            RentPeriod = mvarRentPeriod

        End Get
        Set(ByVal Value As Integer)


            mvarRentPeriod = Value

        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so at least one row is required; otherwise the
    ''' index error is rethrown through LANVOVEXError. Null numbers become 0, null strings become "",
    ''' and null dates stay DBNull, so callers must test dates for DBNull before treating them as
    ''' Date.
    ''' </summary>
    Private Sub FillProperties()
        Try

            ' IIf returns Object and evaluates both branches; with Option Strict Off the result is
            ' converted to the property's type at run time, so a column value that will not
            ' convert raises an error here.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))

            ' A null date is kept as DBNull rather than a default Date, and FillRs relies on this
            ' to write null back.
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")), DBNull.Value, rsMain.Rows(0)("TrnDate"))

            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))

            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))

            LockerType = IIf(IsDBNull(rsMain.Rows(0)("LockerType")), "", rsMain.Rows(0)("LockerType"))

            LockerNumber = IIf(IsDBNull(rsMain.Rows(0)("LockerNumber")), 0, rsMain.Rows(0)("LockerNumber"))

            Amount = IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount"))

            PeriodFrom = IIf(IsDBNull(rsMain.Rows(0)("PeriodFrom")), DBNull.Value, rsMain.Rows(0)("PeriodFrom"))

            PeriodTo = IIf(IsDBNull(rsMain.Rows(0)("PeriodTo")), DBNull.Value, rsMain.Rows(0)("PeriodTo"))

            mvarCurrencyCode = IIf(IsDBNull(rsMain.Rows(0)("CurrencyCode")), "", rsMain.Rows(0)("CurrencyCode"))

            mvarCurrencyRate = IIf(IsDBNull(rsMain.Rows(0)("CurrencyRate")), 0, rsMain.Rows(0)("CurrencyRate"))

            mvarCurrencyAmount = IIf(IsDBNull(rsMain.Rows(0)("CurrencyAmount")), 0, rsMain.Rows(0)("CurrencyAmount"))

            mvarParticulars = IIf(IsDBNull(rsMain.Rows(0)("Particulars")), "", rsMain.Rows(0)("Particulars"))

            mvarPenalAmount = IIf(IsDBNull(rsMain.Rows(0)("PenalAmount")), 0, rsMain.Rows(0)("PenalAmount"))

            mvarStatus = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))

            mvarServiceTaxAmount = IIf(IsDBNull(rsMain.Rows(0)("ServiceTaxAmount")), 0, rsMain.Rows(0)("ServiceTaxAmount"))

            mvarRentPeriod = IIf(IsDBNull(rsMain.Rows(0)("RentPeriod")), 0, rsMain.Rows(0)("RentPeriod"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            ' Always row 0: after InsertUpdateRecord appends a row to the table fetched with zero
            ' keys, the new row is row 0 only when that lookup returned no rows.
            dr = rsMain.Rows(0)

            ' Zero and empty values go back as null, the mirror of FillProperties: an Amount read
            ' as null becomes 0 there and null again here, and a stored 0 is likewise written as
            ' null.
            dr.Item("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)

            ' Dates pass through as they are, so a DBNull loaded by FillProperties is written back
            ' as null.
            dr.Item("TrnDate") = TrnDate

            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)

            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)

            dr.Item("LockerType") = IIf(LockerType = "", DBNull.Value, LockerType)

            dr.Item("LockerNumber") = IIf(LockerNumber = 0, DBNull.Value, LockerNumber)

            dr.Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)

            dr.Item("PeriodFrom") = PeriodFrom

            dr.Item("PeriodTo") = PeriodTo

            dr.Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)

            ' Unlike the other columns, these two are written as they are, so 0 stays 0 rather
            ' than becoming null.
            dr.Item("CurrencyRate") = mvarCurrencyRate

            dr.Item("CurrencyAmount") = mvarCurrencyAmount

            dr.Item("Particulars") = IIf(mvarParticulars = "", DBNull.Value, mvarParticulars)

            dr.Item("PenalAmount") = IIf(PenalAmount = 0, DBNull.Value, PenalAmount)

            dr.Item("ServiceTaxAmount") = IIf(ServiceTaxAmount = 0, DBNull.Value, ServiceTaxAmount)

            dr.Item("Status") = IIf(Status = 0, DBNull.Value, Status)

            dr.Item("RentPeriod") = IIf(RentPeriod = 0, DBNull.Value, RentPeriod)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

  
    ''' <summary>
    ''' Returns False when no row comes back; rsMain is then the empty table, and the properties
    ''' keep whatever values they held before.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal pAuto As Integer) As Boolean
        Dim Obj As dTrnLocker
        Try

            Obj = New dTrnLocker
            rsMain = Obj.GetRecord(pBranchId, pTrnDate, pAuto, "")

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            Obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the property values through dTrnLocker and returns its success flag. In Insert mode,
    ''' or when nothing has been loaded yet, it first fetches a table and appends a blank row;
    ''' otherwise it overwrites row 0 of the table from the last GetRecord. UpdateMode is ByRef but
    ''' is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim Obj As dTrnLocker
        Try
            Obj = New dTrnLocker
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Zero keys and the OLE Automation base date are passed only to obtain a table
                ' with the record's columns.
                GetRecord(0, Date.FromOADate(0), 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()

            Dim blnSuccess As Boolean = Obj.InsertUpdateRecord(rsMain)
            If blnSuccess Then
            End If
            Return blnSuccess

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        Finally
            Obj = Nothing
        End Try
    End Function


    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Dispose of unmanaged resources.
        Dispose(True)
        'Suppress finalization.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Releases rsMain whether or not disposing is True; setting the flag first makes any repeat
    ''' call skip all of this.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.disposed Then
            ' If disposing equals true, dispose all managed and unmanaged resources.
            Me.disposed = True
            If Not (rsMain Is Nothing) Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If

            rsMain = Nothing
            dr = Nothing

        End If
    End Sub
 
End Class
