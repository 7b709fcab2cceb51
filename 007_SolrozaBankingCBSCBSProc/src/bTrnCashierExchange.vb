' Holds one cashier exchange record (an amount in a currency, with name, identity and address
' text) and moves it between properties and a DataTable from CBSData.dTrnCashierExchange. The two
' GetRecord overloads load rsMain and copy its first row into the properties. InsertUpdateRecord
' writes the properties into that row, passes the table to the data layer, and reloads the
' properties after a successful save. IsValid checks the properties before a save and reports
' problems in ErrorStr, which the lookups also set when nothing is found. FillProperties and
' FillRs each have a row-level overload and a parameterless one that targets row 0 of rsMain and
' does nothing when the table is missing or empty.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class bTrnCashierExchange
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnCashierExchange"
    ''' <summary>
    ''' Table from the last load, shared by the lookups and InsertUpdateRecord; row 0 is the record
    ''' the properties mirror.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Set to "Record not found" by a failed lookup, or to pipe-terminated messages by IsValid.
    ''' Only IsValid clears it.
    ''' </summary>
    Public ErrorStr As String
    Private mvarAutoNo As Integer 'local copy
    Private mvarCashierAuto As Integer 'local
    Private mvarTrnDate As Object 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarCurrencyCode As String 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarName As String 'local
    Private mvarIdentityNo As String 'local
    Private mvarAdd1 As String 'local
    Private mvarAdd2 As String 'local
    Private mvarPinCode As String 'local
    Private mvarCity As String 'local
    Private mvarCountry As String 'local
    Private mvarParticulars As String 'local
    Private mvarOpr As Integer 'local copy

    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property

    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCashierAuto = Value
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


    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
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

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property IdentityNo() As String
        Get
            IdentityNo = mvarIdentityNo
        End Get
        Set(ByVal Value As String)
            mvarIdentityNo = Value
        End Set
    End Property

    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal Value As String)
            mvarAdd1 = Value
        End Set
    End Property

    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal Value As String)
            mvarAdd2 = Value
        End Set
    End Property

    Public Property PinCode() As String
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal Value As String)
            mvarPinCode = Value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property


    Public Property Country() As String
        Get
            Country = mvarCountry
        End Get
        Set(ByVal Value As String)
            mvarCountry = Value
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


    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            ' The guard makes this a no-op on a missing or empty table, so callers can run it
            ' after any load.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                Exit Sub
            End If
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Numeric, date and currency columns are converted directly. A NULL in Auto, CashierAuto,
    ''' TrnDate, BranchCode, CurrencyCode or Amount therefore raises an error wrapped by LANVOVEXError.
    ''' Text columns use ToString, which turns NULL into an empty string. Opr is the only numeric
    ''' column read with a NULL check.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then
                Exit Sub
            End If
            AutoNo = CType(dr("Auto"), Integer)
            CashierAuto = CType(dr("CashierAuto"), Integer)
            TrnDate = CType(dr("TrnDate"), DateTime)
            BranchCode = CType(dr("BranchCode"), Integer)
            CurrencyCode = CStr(dr("CurrencyCode"))
            Amount = CDec(dr("Amount"))
            Name = dr("Name").ToString()
            IdentityNo = dr("IdentityNo").ToString()
            Add1 = dr("Add1").ToString()
            Add2 = dr("Add2").ToString()
            PinCode = dr("PinCode").ToString()
            City = dr("City").ToString()
            Country = dr("Country").ToString()
            Particulars = dr("Particulars").ToString()
            If IsDBNull(dr("Opr")) Then
                Opr = 0
            Else
                Opr = CType(dr("Opr"), Integer)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                Exit Sub
            End If

            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Writes every property except AutoNo into the row, so the Auto column keeps whatever the row
    ''' already had. Text values are trimmed, and a null, empty or blank string becomes NULL. For
    ''' example, Particulars "  cash  " is stored as "cash", while "   " is stored as NULL.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then
                Exit Sub
            End If

            dr("CashierAuto") = CashierAuto
            ' TrnDate must hold a value convertible to DateTime at this point.
            dr("TrnDate") = CType(TrnDate, DateTime)
            dr("BranchCode") = BranchCode
            dr("CurrencyCode") = CurrencyCode
            dr("Amount") = Amount
            If String.IsNullOrEmpty(Name) OrElse Name.Trim = "" Then
                dr("Name") = DBNull.Value
            Else
                dr("Name") = Name.Trim
            End If
            If String.IsNullOrEmpty(IdentityNo) OrElse IdentityNo.Trim = "" Then
                dr("IdentityNo") = DBNull.Value
            Else
                dr("IdentityNo") = IdentityNo.Trim
            End If
            If String.IsNullOrEmpty(Add1) OrElse Add1.Trim = "" Then
                dr("Add1") = DBNull.Value
            Else
                dr("Add1") = Add1.Trim
            End If
            If String.IsNullOrEmpty(Add2) OrElse Add2.Trim = "" Then
                dr("Add2") = DBNull.Value
            Else
                dr("Add2") = Add2.Trim
            End If
            If String.IsNullOrEmpty(PinCode) OrElse PinCode.Trim = "" Then
                dr("PinCode") = DBNull.Value
            Else
                dr("PinCode") = PinCode.Trim
            End If
            If String.IsNullOrEmpty(City) OrElse City.Trim = "" Then
                dr("City") = DBNull.Value
            Else
                dr("City") = City.Trim
            End If
            If String.IsNullOrEmpty(Country) OrElse Country.Trim = "" Then
                dr("Country") = DBNull.Value
            Else
                dr("Country") = Country.Trim
            End If
            If String.IsNullOrEmpty(Particulars) OrElse Particulars.Trim = "" Then
                dr("Particulars") = DBNull.Value
            Else
                dr("Particulars") = Particulars.Trim
            End If
            ' Opr of 0 or below is stored as NULL, matching FillProperties, which reads NULL back
            ' as 0.
            If Opr > 0 Then
                dr("Opr") = Opr
            Else
                dr("Opr") = DBNull.Value
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads by auto number. When no rows come back it sets ErrorStr and returns False without
    ''' touching the properties, though rsMain is replaced by whatever the data layer returned.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        Dim oData As CBSData.dTrnCashierExchange
        Try
            oData = New CBSData.dTrnCashierExchange
            rsMain = oData.GetRecord(AutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            oData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The TrnDate parameter shadows the property of the same name, so the property is not read
    ''' here.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Object, ByVal CashierAuto As Integer) As Boolean
        Dim oData As CBSData.dTrnCashierExchange
        Try
            oData = New CBSData.dTrnCashierExchange
            ' When IsDateNull reports TrnDate as null, the lookup uses Date.MinValue and cashier
            ' 0, ignoring the CashierAuto argument.
            If IsDateNull(TrnDate) Then
                rsMain = oData.GetRecord(BranchID, Date.MinValue, 0)
            Else
                rsMain = oData.GetRecord(BranchID, CType(TrnDate, DateTime), CashierAuto)
            End If

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            oData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties and returns the data layer's result. On success, FillProperties copies
    ''' row 0 back into the properties, so any values the data layer placed in that row become
    ''' visible to the caller.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim oData As CBSData.dTrnCashierExchange
        Try
            oData = New CBSData.dTrnCashierExchange
            ' In update mode with no prior load, this empty table has no rows, so FillRs writes
            ' nothing before the table reaches the data layer.
            If IsNothing(rsMain) Then
                rsMain = New DataTable()
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Insert mode replaces rsMain with the data layer's table for auto number 0 and
                ' appends a new row. When that table is empty, the new row is Rows(0), which
                ' FillRs fills, and the call also sets ErrorStr to "Record not found". If rows do
                ' come back, the call copies the first of them into the properties before FillRs
                ' reads them.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            InsertUpdateRecord = oData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            oData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects one pipe-terminated message per failed check. For example, Amount 0 with an empty
    ''' Name gives "Amount is required|Name is required|" and a False result. Only Amount, Name,
    ''' IdentityNo and Add1 are checked, and whitespace-only text counts as missing.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim blnReturnValue As Boolean = False

        Try
            ErrorStr = ""

            If Amount <= 0 Then
                ErrorStr &= "Amount is required|"
            End If

            If String.IsNullOrEmpty(Name) OrElse Name.Trim.Length = 0 Then
                ErrorStr &= "Name is required|"
            End If

            If String.IsNullOrEmpty(IdentityNo) OrElse IdentityNo.Trim.Length = 0 Then
                ErrorStr &= "IdentityNo is required|"
            End If

            If String.IsNullOrEmpty(Add1) OrElse Add1.Trim.Length = 0 Then
                ErrorStr &= "Address1 is required|"
            End If

            If ErrorStr.Trim.Length = 0 Then
                blnReturnValue = True
            Else
                blnReturnValue = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try

        Return blnReturnValue
    End Function


End Class
