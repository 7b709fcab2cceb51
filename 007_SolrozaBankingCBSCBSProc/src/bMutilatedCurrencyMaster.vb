' Holds one mutilated currency master record (the cashier links, date, branch, currency, amount
' and the presenter's details) together with its detail lines in a bMutilatedCurrencyDetailsColl.
' GetRecord loads a single row from the dMutilatedCurrencyMaster data layer into rsMain and copies
' row 0 into the properties. InsertUpdateRecord writes the properties back and saves the master
' first. Only after that save succeeds does it give the master's AutoNo to the detail collection
' and save the details. Each method wraps any exception with its own name and gModuleName before
' rethrowing it.
Option Strict On
Option Explicit On
Imports System
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bMutilatedCurrencyMaster
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMutilatedCurrencyMaster"

    ''' <summary>
    ''' Table from the last GetRecord or insert; row 0 is the current master record.
    ''' </summary>
    Private rsMain As DataTable
    Public ErrorStr As String

    Private mvarAutoNo As Integer
    Private mvarCashierRecAuto As Integer
    Private mvarCashierPayAuto As Integer
    ''' <summary>
    ''' Typed as Object so it can hold an absent date; it is converted with CDate on both load and
    ''' save.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarCurrencyCode As String
    Private mvarAmount As Decimal
    Private mvarNoOfDenos As Integer
    Private mvarName As String
    Private mvarIdentityNo As String
    Private mvarAdd1 As String
    Private mvarAdd2 As String
    Private mvarPinCode As String
    Private mvarCity As String
    Private mvarCountry As String
    Private mvarParticulars As String
    ''' <summary>
    ''' A value of 0 stands for a database null in both directions: a null column loads as 0, and 0
    ''' or less is saved as null.
    ''' </summary>
    Private mvarOpr As Integer
    ''' <summary>
    ''' Created once in the constructor and exposed read-only, so callers always work on the same
    ''' list.
    ''' </summary>
    Private mvarMutCurrDetailsColl As bMutilatedCurrencyDetailsColl

    Public ReadOnly Property MutCurrDetailsColl() As bMutilatedCurrencyDetailsColl
        Get
            MutCurrDetailsColl = mvarMutCurrDetailsColl
        End Get
    End Property
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarAutoNo = value
        End Set
    End Property

    Public Property CashierRecAuto() As Integer
        Get
            CashierRecAuto = mvarCashierRecAuto
        End Get
        Set(ByVal value As Integer)
            mvarCashierRecAuto = value
        End Set
    End Property


    Public Property CashierPayAuto() As Integer
        Get
            CashierPayAuto = mvarCashierPayAuto
        End Get
        Set(ByVal value As Integer)
            mvarCashierPayAuto = value
        End Set
    End Property


    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property NoOfDenos() As Integer
        Get
            NoOfDenos = mvarNoOfDenos
        End Get
        Set(ByVal value As Integer)
            mvarNoOfDenos = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property

    Public Property IdentityNo() As String
        Get
            IdentityNo = mvarIdentityNo
        End Get
        Set(ByVal value As String)
            mvarIdentityNo = value
        End Set
    End Property

    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal value As String)
            mvarAdd1 = value
        End Set
    End Property

    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal value As String)
            mvarAdd2 = value
        End Set
    End Property

    Public Property PinCode() As String
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal value As String)
            mvarPinCode = value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal value As String)
            mvarCity = value
        End Set
    End Property

    Public Property Country() As String
        Get
            Country = mvarCountry
        End Get
        Set(ByVal value As String)
            mvarCountry = value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal value As String)
            mvarParticulars = value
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
    ''' Creating the detail collection here means MutCurrDetailsColl is never Nothing for callers or
    ''' for FillProperties.
    ''' </summary>
    Public Sub New()
        mvarMutCurrDetailsColl = New bMutilatedCurrencyDetailsColl
    End Sub

    Private Sub FillProperties()
        'Purpose : Fills the Property Values with the values from the collection
        'Meant for CLASSES ONLY

        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Try
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Columns are read by name. TrnDate, BranchCode, CurrencyCode, Amount, NoOfDenos and the two
    ''' cashier links are converted directly, so a null in any of them makes the conversion throw;
    ''' the text fields fall back to "" through DBNull.ToString.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        'Purpose : Fills the Property Values with the values from the specified datarow
        'Meant for Classes ONLY

        Try
            If IsNothing(dr) Then Exit Sub
            ' Loading the master sets only the detail collection's MasterAuto; its items are
            ' loaded only when FillCollection is called on it.
            MutCurrDetailsColl.MasterAuto = CInt(dr("Auto"))
            AutoNo = CInt(dr("Auto"))
            CashierRecAuto = CInt(dr("CashierRecAuto"))
            CashierPayAuto = CInt(dr("CashierPayAuto"))
            TrnDate = CDate(dr("TrnDate"))
            BranchCode = CInt(dr("BranchCode"))
            CurrencyCode = CStr(dr("CurrencyCode"))
            Amount = CDec(dr("Amount"))
            NoOfDenos = CInt(dr("NoOfDenos"))
            Name = dr("Name").ToString
            IdentityNo = dr("IdentityNo").ToString
            Add1 = dr("Add1").ToString
            Add2 = dr("Add2").ToString
            PinCode = dr("PinCode").ToString
            City = dr("City").ToString
            Country = dr("Country").ToString
            Particulars = dr("Particulars").ToString
            ' Opr is the only numeric column with a null check, so a null loads as 0.
            If IsDBNull(dr("Opr")) Then Opr = 0 Else Opr = CInt(dr("Opr"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        'Purpose : Fills the fields of the rs with the Property Values

        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Try
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' AutoNo is not written, so the row keeps its key. Each optional text field is trimmed, and
    ''' blank values become null: a Name of " Ravi " is stored as "Ravi", and a City of "" is stored
    ''' as DBNull.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        'Purpose : Fills the rs fields with the Property values
        Try
            If IsNothing(dr) Then Exit Sub
            dr("CashierRecAuto") = CashierRecAuto
            dr("CashierPayAuto") = CashierPayAuto
            ' TrnDate must be convertible by CDate here, or the save fails with a wrapped
            ' exception.
            dr("TrnDate") = CDate(TrnDate)
            dr("BranchCode") = BranchCode
            dr("CurrencyCode") = CurrencyCode
            dr("Amount") = Amount
            dr("NoOfDenos") = NoOfDenos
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
            ' Example: Opr 0 or -1 is saved as null, and Opr 12 is saved as 12.
            If Opr <= 0 Then dr("Opr") = DBNull.Value Else dr("Opr") = Opr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False with ErrorStr set when no row comes back; the properties and the detail
    ''' collection's MasterAuto then keep their old values.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        'Purpose : To get the specified record and fill the properties
        'Output  : True/False. Also fills the properties
        'Meant for CLASSES ONLY
        Dim rsData As dMutilatedCurrencyMaster

        Try
            rsData = New dMutilatedCurrencyMaster
            rsMain = rsData.GetRecord(AutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                GetRecord = False
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try

    End Function

    Public Function GetRecord(ByVal BranchID As Integer, _
    ByVal TrnDate As Object, ByVal CashierAuto As Integer, ByVal Indicator As Byte) As Boolean
        Dim rsData As dMutilatedCurrencyMaster

        Try
            rsData = New dMutilatedCurrencyMaster
            ' When IsDateNull reports TrnDate as absent, the lookup uses a Nothing date, cashier 0
            ' and indicator 1, and the CashierAuto and Indicator that were passed in are ignored.
            If IsDateNull(TrnDate) Then
                rsMain = rsData.GetRecord(BranchID, Nothing, 0, 1)
            Else
                ' Otherwise the branch, the date, the cashier and the indicator are all passed to
                ' the data layer.
                rsMain = rsData.GetRecord(BranchID, CDate(TrnDate), CashierAuto, Indicator)
            End If
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                GetRecord = False
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try

    End Function
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        'Purpose : Insert or Update the record based on the updatemode
        'Input   : Updatemode
        'Output  : True/False
        'Meant for TRANSACTIONAL/CLASSES
        Dim rsData As dMutilatedCurrencyMaster

        Try
            rsData = New dMutilatedCurrencyMaster
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with the table the data layer returns for key 0, so the new row
                ' below gets that table's columns; the Boolean result is ignored, and ErrorStr may
                ' be set.
                Call GetRecord(0)
                'Add a new row
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' Fills only row 0; in update mode without an earlier GetRecord, rsMain is an empty
            ' new table and nothing is filled.
            Call FillRs()
            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                ' Reads row 0 again after the save so that AutoNo reflects whatever key the data
                ' layer left in the row; the details are then tied to that key.
                Call FillProperties()
                'update child details
                MutCurrDetailsColl.MasterAuto = AutoNo
                ' The function's result becomes the details' result, so a saved master with failed
                ' details returns False. If the master save fails, the details are never
                ' attempted.
                InsertUpdateRecord = MutCurrDetailsColl.SaveCollection(UpdateMode)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' All checks run and their messages accumulate, separated by "|". Example: Amount 0 and a
    ''' blank Name give "Amount is required|Name is required|" and False. The detail items and the
    ''' other fields, such as CurrencyCode and TrnDate, are not checked here.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ErrorStr = ""
            If Amount <= 0 Then
                ErrorStr = ErrorStr & "Amount is required|"
            End If
            If NoOfDenos <= 0 Then
                ErrorStr = ErrorStr & "No Of Denominations is required|"
            End If
            If String.IsNullOrEmpty(Name) OrElse Name.Trim.Length = 0 Then
                ErrorStr = ErrorStr & "Name is required|"
            End If
            If String.IsNullOrEmpty(IdentityNo) OrElse IdentityNo.Trim.Length = 0 Then
                ErrorStr = ErrorStr & "IdentityNo is required|"
            End If
            If String.IsNullOrEmpty(Add1) OrElse Add1.Trim.Length = 0 Then
                ErrorStr = ErrorStr & "Address1 is required|"
            End If

            If ErrorStr.Trim.Length = 0 Then
                IsValid = True
            Else
                IsValid = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
End Class
