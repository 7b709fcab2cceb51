' Holds one transaction row, keyed by branch, transaction date and an Auto number, and moves it
' between the class fields and a DataTable that the dBCTTTransactions data class reads and saves.
' GetRecord loads the table and copies row 0 into the fields. InsertUpdateRecord writes the fields
' back into row 0 and passes the whole table to the data class. The rsMain table is the state
' shared by these calls, so an update changes the row loaded earlier, or else a table fetched with
' the current key properties. GetRecordsForDate is a separate pass-through that returns a table
' for a date range.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bBCTTTransactions
    Inherits BusinessCommon

    'Properties Variables
    Private mvarBranchCode As Integer
    Private mvarTrnDate As Object
    Private mvarAuto As Integer
    Private mvarAcno As Double
    Private mvarDepositNumber As Short
    Private mvarAmount As Decimal
    Private mvarTaxPercent As Single
    Private mvarTaxAmount As Decimal
    Private mvarParticulars As String
    ''' <summary>
    ''' Status has no public property: it is filled from the loaded row and written back by FillRs
    ''' as loaded, or as 0 if no row was ever loaded.
    ''' </summary>
    Private mvarStatus As Short
    Private mvarGLAcno As Double

    ''' <summary>
    ''' Table from the last load; row 0 is the only row that FillProperties reads and FillRs writes.
    ''' </summary>
    Private rsMain As DataTable

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBCTTTransactions"

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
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

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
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

    Public Property TaxPercent() As Single
        Get
            TaxPercent = mvarTaxPercent
        End Get
        Set(ByVal Value As Single)
            mvarTaxPercent = Value
        End Set
    End Property

    Public Property TaxAmount() As Decimal
        Get
            TaxAmount = mvarTaxAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTaxAmount = Value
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

    Public Property GLACNO() As Double
        Get
            GLACNO = mvarGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarGLAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the fields and turns a database null into 0, an empty string or DBNull.
    ''' IIf returns Object and Option Strict Off converts it to each field's type, so a null Amount
    ''' gives 0 and a stored 150.25 gives 150.25. The table must have at least one row, which
    ''' GetRecord checks before calling this.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            mvarBranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode"))
            ' TrnDate is an Object, so a null date stays DBNull instead of becoming a default
            ' date.
            TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")) = True, System.DBNull.Value, .Rows(0).Item("TrnDate"))
            mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")) = True, 0, .Rows(0).Item("auto"))
            mvarAcno = IIf(IsDBNull(.Rows(0).Item("acno")) = True, 0, .Rows(0).Item("acno"))
            mvarDepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")) = True, 0, .Rows(0).Item("DepositNumber"))
            mvarAmount = IIf(IsDBNull(.Rows(0).Item("Amount")) = True, 0, .Rows(0).Item("Amount"))
            mvarTaxPercent = IIf(IsDBNull(.Rows(0).Item("TaxPercent")) = True, 0, .Rows(0).Item("TaxPercent"))
            mvarTaxAmount = IIf(IsDBNull(.Rows(0).Item("TaxAmount")) = True, 0, .Rows(0).Item("TaxAmount"))
            mvarParticulars = IIf(IsDBNull(.Rows(0).Item("Particulars")) = True, "", .Rows(0).Item("Particulars"))
            mvarStatus = IIf(IsDBNull(.Rows(0).Item("status")) = True, 0, .Rows(0).Item("status"))
            mvarGLAcno = IIf(IsDBNull(.Rows(0).Item("GLAcno")) = True, 0, .Rows(0).Item("GLAcno"))
        End With
    End Sub

    ''' <summary>
    ''' Writes every field, including the key columns and status, into row 0. DataTable column
    ''' lookup falls back to ignoring case, so 'trndate' reaches the TrnDate column.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("BranchCode") = mvarBranchCode
            .Rows(0).Item("trndate") = mvarTrnDate
            .Rows(0).Item("Auto") = mvarAuto
            .Rows(0).Item("acno") = mvarAcno
            .Rows(0).Item("depositnumber") = mvarDepositNumber
            .Rows(0).Item("amount") = mvarAmount
            .Rows(0).Item("taxpercent") = mvarTaxPercent
            .Rows(0).Item("taxamount") = mvarTaxAmount
            .Rows(0).Item("particulars") = mvarParticulars
            .Rows(0).Item("status") = mvarStatus
            .Rows(0).Item("glacno") = mvarGLAcno
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when a row was found and copied. An empty result leaves the properties
    ''' unchanged and returns False, and any exception is swallowed and also gives False.
    ''' </summary>
    Public Function GetRecord(ByVal iBranchCode As Integer, ByVal iTrnDate As Object, ByVal iAuto As Integer) As Boolean
        Dim dBCTTTransactions As dBCTTTransactions
        Try
            dBCTTTransactions = New dBCTTTransactions
            rsMain = dBCTTTransactions.GetRecord(iBranchCode, iTrnDate, iAuto)

            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch Exc As Exception
            GetRecord = False
        Finally
            dBCTTTransactions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' If nothing was loaded, the table is fetched with the current BranchCode, TrnDate and Auto,
    ''' so these must be set first. UpdateMode 1 adds a blank row for FillRs to fill; any other mode
    ''' overwrites row 0 of the loaded table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dBCTTTransactions As dBCTTTransactions
        Try
            dBCTTTransactions = New dBCTTTransactions
            If rsMain Is Nothing Then
                rsMain = New DataTable
                rsMain = dBCTTTransactions.GetRecord(BranchCode, TrnDate, Auto_Renamed)
            End If
            If UpdateMode = 1 Then
                Dim rsNewRow As DataRow
                rsNewRow = rsMain.NewRow
                ' InsertAt instead of Add puts the new row at index 0, where FillRs writes.
                rsMain.Rows.InsertAt(rsNewRow, 0)
            End If
            Call FillRs()
            InsertUpdateRecord = dBCTTTransactions.InsertUpdateRecord(rsMain)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName)
        Finally
            dBCTTTransactions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and both dates straight to the data class and returns its table. It does
    ''' not touch rsMain or the properties.
    ''' </summary>
    Public Function GetRecordsForDate(ByVal iBranchCode As Integer, ByVal sTrnDate As Date, ByVal eTrnDate As Date) As DataTable
        Dim dBCTTTransactions As New dBCTTTransactions
        Try
            GetRecordsForDate = dBCTTTransactions.GetRecordsForDate(iBranchCode, sTrnDate, eTrnDate)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecordsForDate", gModuleName)
        Finally
            dBCTTTransactions = Nothing
        End Try
    End Function

End Class
