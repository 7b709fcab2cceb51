' Holds one Haj payment transaction for the business layer: pilgrim details, amounts, currency and
' the daily transaction it refers to. GetRecord and GetRecordByDailyAutoNoTrnDate fetch a table
' from dHajTransaction into rsMain and copy its first row into the properties. InsertUpdateRecord
' copies the properties back into the first row and hands the table to the data layer. In insert
' mode the table is first reloaded, and a row is appended and numbered from GetAutoNo. GetAutoNo,
' GetRecordByDailyAutoNo and Reject just forward to a fresh data object and leave rsMain alone.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bHajTransaction
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bHajTransaction"
    ''' <summary>
    ''' rsMain is the table shared by the load and save paths. dr is the working row for both
    ''' InsertUpdateRecord and FillRs, so whichever ran last decides what it points to.
    ''' </summary>
    Dim rsMain As DataTable, dr As DataRow
   
    ''' <summary>
    ''' Auto is the row key: it is set on insert from GetAutoNo and read back by FillProperties.
    ''' </summary>
    Dim mVarAuto As Int32

    Public Property Auto() As Int32
        Get
            Auto = mVarAuto
        End Get
        Set(ByVal Value As Int32)
            mVarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as Object so it can carry DBNull from FillProperties as well as a date. FillRs converts
    ''' it through GetDateForDB before storing.
    ''' </summary>
    Dim mvarTrnDate As Object

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Dim mvarBranchCode As Int32

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property

    Dim mvarAcNo As Double

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Dim mvarParticulars As String
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Dim mvarOperator As Int32

    Public Property mOperator() As Int32
        Get
            mOperator = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property

    Dim mvarSupervisor As Int32

    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property

    Dim mvarRefDailyAutoNo As Int32

    Public Property RefDailyAutoNo() As Int32
        Get
            RefDailyAutoNo = mvarRefDailyAutoNo
        End Get
        Set(ByVal Value As Int32)
            mvarRefDailyAutoNo = Value
        End Set
    End Property

    Dim mvarStatus As Int32

    Public Property Status() As Int32
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int32)
            mvarStatus = Value
        End Set
    End Property

    Dim mvarPilgrimName As String

    Public Property PilgrimName() As String
        Get
            PilgrimName = mvarPilgrimName
        End Get
        Set(ByVal Value As String)
            mvarPilgrimName = Value
        End Set
    End Property

    Dim mvarPilgrimFName As String

    Public Property PilgrimFName() As String
        Get
            PilgrimFName = mvarPilgrimFName
        End Get
        Set(ByVal Value As String)
            mvarPilgrimFName = Value
        End Set
    End Property

    Dim mvarProvince As String

    Public Property Province() As String
        Get
            Province = mvarProvince
        End Get
        Set(ByVal Value As String)
            mvarProvince = Value
        End Set
    End Property

    Dim mvarMinistrySrNo As String

    Public Property MinistrySrNo() As String
        Get
            MinistrySrNo = mvarMinistrySrNo
        End Get
        Set(ByVal Value As String)
            mvarMinistrySrNo = Value
        End Set
    End Property

    Dim mvarAmount As Double

    Public Property Amount() As Double
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Double)
            mvarAmount = Value
        End Set
    End Property

    Dim mvarBankFee As Double

    Public Property BankFee() As Double
        Get
            BankFee = mvarBankFee
        End Get
        Set(ByVal Value As Double)
            mvarBankFee = Value
        End Set
    End Property

    Dim mvarTotalAmount As Double

    Public Property TotalAmount() As Double
        Get
            TotalAmount = mvarTotalAmount
        End Get
        Set(ByVal Value As Double)
            mvarTotalAmount = Value
        End Set
    End Property

    Dim mvarCurrency As String

    Public Property Currency() As String
        Get
            Currency = mvarCurrency
        End Get
        Set(ByVal Value As String)
            mvarCurrency = Value
        End Set
    End Property

    Dim mvarHajType As String

    Public Property HajType() As String
        Get
            HajType = mvarHajType
        End Get
        Set(ByVal Value As String)
            mvarHajType = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the first row only and, unlike FillRs, has no Try block, so a missing column or an
    ''' empty table raises in the caller's Try, which wraps it under the caller's name.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), DBNull.Value, .Rows(0).Item("Auto"))
            TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
            Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
            Me.mOperator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            RefDailyAutoNo = IIf(IsDBNull(.Rows(0).Item("RefDailyAutoNo")), 0, .Rows(0).Item("RefDailyAutoNo"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))

            PilgrimName = IIf(IsDBNull(.Rows(0).Item("PilgrimName")), "", .Rows(0).Item("PilgrimName"))
            PilgrimFName = IIf(IsDBNull(.Rows(0).Item("PilgrimFName")), "", .Rows(0).Item("PilgrimFName"))
            Province = IIf(IsDBNull(.Rows(0).Item("Province")), "", .Rows(0).Item("Province"))
            MinistrySrNo = IIf(IsDBNull(.Rows(0).Item("MinistrySrNo")), "", .Rows(0).Item("MinistrySrNo"))

            Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
            BankFee = IIf(IsDBNull(.Rows(0).Item("BankFee")), 0, .Rows(0).Item("BankFee"))
            TotalAmount = IIf(IsDBNull(.Rows(0).Item("TotalAmount")), 0, .Rows(0).Item("TotalAmount"))

            ' The Currency property is stored in the CurrencyCode column, here and in FillRs.
            Currency = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))

            HajType = IIf(IsDBNull(.Rows(0).Item("HajType")), "", .Rows(0).Item("HajType"))

        End With
    End Sub

    ''' <summary>
    ''' Writes every property except Auto, which is set only when InsertUpdateRecord creates a row,
    ''' so an update keeps the Auto value that was loaded.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("TrnDate") = GetDateForDB(TrnDate)
            ' Numeric fields are written unchanged, so 0 is stored as 0. Only the text fields map
            ' an empty string to null; for example, Province = "" saves as DBNull.
            dr.Item("BranchCode") = BranchCode
            dr.Item("AcNo") = AcNo
            dr.Item("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            dr.Item("Operator") = Me.mOperator
            dr.Item("Supervisor") = Supervisor
            dr.Item("RefDailyAutoNo") = RefDailyAutoNo
            dr.Item("Status") = Status

            dr.Item("PilgrimName") = IIf(PilgrimName = "", DBNull.Value, PilgrimName)
            dr.Item("PilgrimFName") = IIf(PilgrimFName = "", DBNull.Value, PilgrimFName)
            dr.Item("Province") = IIf(Province = "", DBNull.Value, Province)
            dr.Item("MinistrySrNo") = IIf(MinistrySrNo = "", DBNull.Value, MinistrySrNo)

            dr.Item("Amount") = Amount
            dr.Item("BankFee") = BankFee
            dr.Item("TotalAmount") = TotalAmount

            dr.Item("CurrencyCode") = IIf(Currency = "", DBNull.Value, Currency)

            dr.Item("HajType") = IIf(HajType = "", DBNull.Value, HajType)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when rows came back. With none, rsMain still becomes the empty table and
    ''' the properties keep their previous values.
    ''' </summary>
    Function GetRecord(ByVal pCode As Int32) As Boolean
        Dim dData As dHajTransaction
        Try
            dData = New dHajTransaction
            rsMain = dData.GetRecord(pCode)

            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

    Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dData As dHajTransaction
        Try
            dData = New dHajTransaction
            ' Insert mode, or having no table yet, always reloads through GetRecord(0), so the new
            ' row is built from the table returned for code 0. A save in update mode before any
            ' load also takes this branch and adds a new row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                Call GetRecord(0)
                dr = rsMain.NewRow()
                ' The row is appended, but FillRs fills Rows(0). The two are the same row only
                ' when the table returned for code 0 has no rows.
                rsMain.Rows.Add(dr)
                dr.Item("Auto") = GetAutoNo()
            End If

            Call FillRs()
            ' Saves whichever table rsMain holds, including any other rows loaded with it.
            InsertUpdateRecord = dData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks a new dHajTransaction for the next Auto number; InsertUpdateRecord calls this for each
    ''' row it appends.
    ''' </summary>
    Function GetAutoNo() As Int32
        Dim dData As dHajTransaction
        Try
            dData = New dHajTransaction
            GetAutoNo = dData.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's Int32 result for a daily auto number without touching rsMain or the
    ''' properties; the Long argument is passed through as is.
    ''' </summary>
    Function GetRecordByDailyAutoNo(ByVal DailyAutoNo As Long) As Int32
        Dim dData As dHajTransaction
        Try
            dData = New dHajTransaction
            GetRecordByDailyAutoNo = dData.GetRecordByDailyAutoNo(DailyAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAutoNo", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same load path as GetRecord, but looks the row up by daily auto number and
    ''' transaction date. A later InsertUpdateRecord in update mode then writes into this loaded
    ''' row.
    ''' </summary>
    Function GetRecordByDailyAutoNoTrnDate(ByVal DailyAutoNo As Long, ByVal TrnDate As Object) As Boolean
        Dim dData As dHajTransaction
        Try
            dData = New dHajTransaction
            rsMain = dData.GetRecordByDailyAutoNoTrnDate(DailyAutoNo, TrnDate)

            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecordByDailyAutoNoTrnDate = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards the daily auto number to dHajTransaction.Reject and returns its result, leaving the
    ''' loaded properties and rsMain unchanged.
    ''' </summary>
    Function Reject(ByVal DailyAutoNo As Int32) As Boolean
        Dim dData As dHajTransaction
        Try
            dData = New dHajTransaction
            Return dData.Reject(DailyAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

End Class
