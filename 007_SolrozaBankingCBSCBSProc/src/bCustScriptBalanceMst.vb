' Keeps one per-customer script record (quantity, purchase rate, balance, transaction date) in
' properties and moves it to and from row 0 of a DataTable from dCustScriptBalanceMst. GetRecord
' loads the table and copies row 0 into the properties through FillProperties. InsertUpdateRecord
' copies the properties back through FillRs and hands the whole table to the data layer. rsMain is
' the state these calls share, so an update needs an earlier GetRecord that found a row. The two
' balance queries skip this state and call the data layer directly.
Imports System
Imports System.Linq
Imports Solroza.Banking.CBS.CBSData
Imports VB = Microsoft.VisualBasic

Partial Public Class bCustScriptBalanceMst
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustScriptBalanceMst"
    Private mvarAuto As Int32
    Private mvarPISAuto As Int32
    Private mvarCustomerCode As Int32
    Private mvarTrnDate As Date
    Private mvarScriptCode As String
    Private mvarQty As Int32
    Private mvarPurchaseRate As Decimal
    Private mvarBalance As Int32

    ''' <summary>
    ''' Table from the data layer, of which this class only uses row 0; it is kept between calls so
    ''' InsertUpdateRecord writes back into the row GetRecord loaded.
    ''' </summary>
    Private rsMain As DataTable
    Public ErrorStr As String

    Public Property AutoId() As Int32
        Get
            AutoId = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property
    Public Property PISAuto() As Int32
        Get
            PISAuto = mvarPISAuto
        End Get
        Set(ByVal Value As Int32)
            mvarPISAuto = Value
        End Set
    End Property
    Public Property CustomerCode() As Int32
        Get
            CustomerCode = mvarCustomerCode
        End Get
        Set(ByVal Value As Int32)
            mvarCustomerCode = Value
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
    Public Property ScriptCode() As String
        Get
            ScriptCode = mvarScriptCode
        End Get
        Set(ByVal Value As String)
            mvarScriptCode = Value
        End Set
    End Property
    Public Property Qty() As Int32
        Get
            Qty = mvarQty
        End Get
        Set(ByVal Value As Int32)
            mvarQty = Value
        End Set
    End Property
    Public Property PurchaseRate() As Decimal
        Get
            PurchaseRate = mvarPurchaseRate
        End Get
        Set(ByVal Value As Decimal)
            mvarPurchaseRate = Value
        End Set
    End Property
    Public Property Balance() As Int32
        Get
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Int32)
            mvarBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties, turning each DBNull into 0 or an empty string. IIf returns
    ''' Object, so each value is converted implicitly to the property type, and a value that does
    ''' not fit that type throws. rsMain must hold at least one row.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Me.AutoId = VB.IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            Me.PISAuto = VB.IIf(IsDBNull(.Rows(0).Item("PISAuto")), 0, .Rows(0).Item("PISAuto"))
            Me.CustomerCode = VB.IIf(IsDBNull(.Rows(0).Item("CustomerCode")), 0, .Rows(0).Item("CustomerCode"))
            ' TrnDate is not null-mapped here and goes through the base class date helper instead.
            Me.TrnDate = Me.GetDateFromDB(.Rows(0).Item("TrnDate"))
            Me.ScriptCode = VB.IIf(IsDBNull(.Rows(0).Item("ScriptCode")), "", .Rows(0).Item("ScriptCode"))
            Me.Qty = VB.IIf(IsDBNull(.Rows(0).Item("Qty")), 0, .Rows(0).Item("Qty"))
            Me.PurchaseRate = VB.IIf(IsDBNull(.Rows(0).Item("PurchaseRate")), 0, .Rows(0).Item("PurchaseRate"))
            Me.Balance = VB.IIf(IsDBNull(.Rows(0).Item("Balance")), 0, .Rows(0).Item("Balance"))
        End With
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: zero numbers and an empty or null ScriptCode are stored as
    ''' DBNull. Because FillProperties turns DBNull back into 0, a Qty of 0 is saved as null and
    ''' read back as 0, so zero and missing look the same once stored.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Auto") = VB.IIf(Me.AutoId = 0, DBNull.Value, Me.AutoId)
            .Rows(0).Item("PISAuto") = VB.IIf(Me.PISAuto = 0, DBNull.Value, Me.PISAuto)
            .Rows(0).Item("CustomerCode") = VB.IIf(Me.CustomerCode = 0, DBNull.Value, Me.CustomerCode)
            .Rows(0).Item("TrnDate") = Me.GetDateForDB(Me.TrnDate)
            .Rows(0).Item("ScriptCode") = VB.IIf(String.IsNullOrEmpty(Me.ScriptCode), DBNull.Value, Me.ScriptCode)
            .Rows(0).Item("Qty") = VB.IIf(Me.Qty = 0, DBNull.Value, Me.Qty)
            .Rows(0).Item("PurchaseRate") = VB.IIf(Me.PurchaseRate = 0, DBNull.Value, Me.PurchaseRate)
            .Rows(0).Item("Balance") = VB.IIf(Me.Balance = 0, DBNull.Value, Me.Balance)
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer finds a row. With no row the result stays at its
    ''' default False and the properties keep their old values, but rsMain is still replaced by the
    ''' empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int32) As Boolean
        Dim ObjData As dCustScriptBalanceMst
        Try
            ObjData = New dCustScriptBalanceMst
            rsMain = ObjData.GetRecord(pAuto)

            If Not (rsMain.Rows.Count = 0) Then
                Call FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ObjData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim ObjData As dCustScriptBalanceMst
        Try
            ObjData = New dCustScriptBalanceMst

            ' With no table yet, GetRecord(0) sets rsMain to a table from the data layer before
            ' any row is added or filled.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Me.GetRecord(0)
            End If

            ' Update mode adds no row, so row 0 must already exist from an earlier GetRecord that
            ' found a record. An insert clears the rows held before, so the added row is row 0.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            Call FillRs()

            ' Returns the data layer's result, and any exception is rethrown through LANVOVEXError
            ' with this class's module name.
            InsertUpdateRecord = ObjData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ObjData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses only its arguments and neither reads nor changes the properties or rsMain.
    ''' </summary>
    Public Function GetBalanceForScript(ByVal CustomerCode As Integer, ByVal ScriptCode As String) As Decimal
        Try
            Return (New dCustScriptBalanceMst).GetBalanceForScript(CustomerCode, ScriptCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceForScript", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetBalanceForScript, delegating to the data layer's shadow sell query.
    ''' </summary>
    Public Function GetShadowSellBalanceForScript(ByVal CustomerCode As Integer, ByVal ScriptCode As String) As Decimal
        Try
            Return (New dCustScriptBalanceMst).GetShadowSellBalanceForScript(CustomerCode, ScriptCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetShadowSellBalanceForScript", gModuleName)
        End Try
    End Function

End Class
