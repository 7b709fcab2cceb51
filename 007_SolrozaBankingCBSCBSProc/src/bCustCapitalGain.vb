' Holds one customer capital-gain record for a security bought and sold, and moves it between a
' DataTable row and typed properties. GetRecord fetches the row through dCustCapitalGain and
' copies it into the properties with FillProperties. InsertUpdateRecord copies the properties back
' with FillRs and hands the same table to the data layer. rsMain is the state the two share, so an
' update relies on an earlier GetRecord having left a row in it. HoldDays and ProfitLoss are
' read-only here and are recomputed from the dates, rates and quantity on every save.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bCustCapitalGain
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustCapitalGain"
    Private mvarAuto As Int32
    Private mvarPISAuto As Int32
    Private mvarCustomerCode As Int32
    Private mvarScriptCode As String
    Private mvarPurchaseDate As Date
    Private mvarSellingDate As Date
    Private mvarHoldDays As Int16
    Private mvarPurchaseRate As Decimal
    Private mvarSellingRate As Decimal
    Private mvarQty As Int16
    Private mvarProfitLoss As Decimal

    ''' <summary>
    ''' Table returned by the data layer. Row 0 is the only row read or written, and the table is
    ''' kept after GetRecord so a later save reuses its columns.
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
    Public Property ScriptCode() As String
        Get
            ScriptCode = mvarScriptCode
        End Get
        Set(ByVal Value As String)
            mvarScriptCode = Value
        End Set
    End Property

    Public Property PurchaseDate() As Date
        Get
            PurchaseDate = mvarPurchaseDate
        End Get
        Set(ByVal value As Date)
            mvarPurchaseDate = value
        End Set
    End Property
    Public Property SellingDate() As Date
        Get
            SellingDate = mvarSellingDate
        End Get
        Set(ByVal value As Date)
            mvarSellingDate = value
        End Set
    End Property
    ''' <summary>
    ''' Set only from a loaded row. The saved value is recomputed in FillRs, so the value read here
    ''' reflects the last load, not pending edits.
    ''' </summary>
    Public ReadOnly Property HoldDays() As Int16
        Get
            Return mvarHoldDays
        End Get
    End Property
    Public Property PurchaseRate() As Decimal
        Get
            PurchaseRate = mvarPurchaseRate
        End Get
        Set(ByVal value As Decimal)
            mvarPurchaseRate = value
        End Set
    End Property
    Public Property SellingRate() As Decimal
        Get
            SellingRate = mvarSellingRate
        End Get
        Set(ByVal value As Decimal)
            mvarSellingRate = value
        End Set
    End Property

    Public Property Qty() As Int16
        Get
            Qty = mvarQty
        End Get
        Set(ByVal Value As Int16)
            mvarQty = Value
        End Set
    End Property
    Public ReadOnly Property ProfitLoss() As Decimal
        Get
            ProfitLoss = mvarProfitLoss
        End Get
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties and turns DBNull into 0 or an empty string. The two dates
    ''' have no DBNull check, so the row must carry both or the assignment to Date fails.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            AutoId = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            PISAuto = IIf(IsDBNull(.Rows(0).Item("PISAuto")), 0, .Rows(0).Item("PISAuto"))
            CustomerCode = IIf(IsDBNull(.Rows(0).Item("CustomerCode")), 0, .Rows(0).Item("CustomerCode"))
            ScriptCode = IIf(IsDBNull(.Rows(0).Item("ScriptCode")), "", .Rows(0).Item("ScriptCode"))
            PurchaseDate = .Rows(0).Item("PurchaseDate")
            SellingDate = .Rows(0).Item("SellingDate")
            mvarHoldDays = IIf(IsDBNull(.Rows(0).Item("HoldDays")), 0, .Rows(0).Item("HoldDays"))
            PurchaseRate = IIf(IsDBNull(.Rows(0).Item("PurchaseRate")), 0, .Rows(0).Item("PurchaseRate"))
            SellingRate = IIf(IsDBNull(.Rows(0).Item("SellingRate")), 0, .Rows(0).Item("SellingRate"))
            Qty = IIf(IsDBNull(.Rows(0).Item("Qty")), 0, .Rows(0).Item("Qty"))
            mvarProfitLoss = IIf(IsDBNull(.Rows(0).Item("ProfitLoss")), 0, .Rows(0).Item("ProfitLoss"))
        End With
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 and stores 0 and empty strings as DBNull, so a zero rate or
    ''' quantity reloads as 0 through FillProperties.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Auto") = IIf(AutoId = 0, DBNull.Value, AutoId)
            .Rows(0).Item("PISAuto") = IIf(PISAuto = 0, DBNull.Value, PISAuto)
            .Rows(0).Item("CustomerCode") = IIf(CustomerCode = 0, DBNull.Value, CustomerCode)
            .Rows(0).Item("ScriptCode") = IIf(String.IsNullOrEmpty(ScriptCode), DBNull.Value, ScriptCode)
            .Rows(0).Item("PurchaseDate") = PurchaseDate
            .Rows(0).Item("SellingDate") = SellingDate
            ' Recomputed on each save with DateDiff in days from SellingDate to PurchaseDate,
            ' independent of the loaded mvarHoldDays.
            .Rows(0).Item("HoldDays") = DateDiff(DateInterval.Day, SellingDate, PurchaseDate)
            .Rows(0).Item("PurchaseRate") = IIf(PurchaseRate = 0, DBNull.Value, PurchaseRate)
            .Rows(0).Item("SellingRate") = IIf(SellingRate = 0, DBNull.Value, SellingRate)
            .Rows(0).Item("Qty") = IIf(Qty = 0, DBNull.Value, Qty)
            ' Purchase value minus selling value: rates 50 and 40 with Qty 3 store 150 - 120 = 30.
            .Rows(0).Item("ProfitLoss") = (PurchaseRate * Qty) - (SellingRate * Qty)
        End With
    End Sub

    Public Function GetRecord(ByVal pAuto As Int32) As Boolean
        Dim sqlData As dCustCapitalGain
        Try
            sqlData = New dCustCapitalGain
            rsMain = sqlData.GetRecord(pAuto)
            ' A nonzero row count converts to True. With no rows the function returns False and
            ' the properties keep their previous values.
            If rsMain.Rows.Count Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            sqlData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim sqlData As New dCustCapitalGain
            ' With no loaded table, GetRecord(0) replaces rsMain with the data layer's result for
            ' key 0, which gives FillRs its columns.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Call Me.GetRecord(0)
            End If
            ' FillRs writes to row 0, so an Update needs a row already loaded by GetRecord or the
            ' indexing fails.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            Call FillRs()
            InsertUpdateRecord = sqlData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
