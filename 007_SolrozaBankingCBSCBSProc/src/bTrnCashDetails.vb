' Holds one cash-detail record, identified by branch, date and auto number, as properties, and
' moves it to and from a DataTable supplied by CBSData.dTrnCashDetails. GetRecord and
' GetRecordByTokenId load rsMain from the data layer and copy its first row into the properties
' through FillProperties. InsertUpdateRecord writes the properties back into the first row through
' FillRs and hands the whole table to the data layer for saving. rsMain is state shared between
' these calls, so a save in update mode writes into whatever row the last load left in place. Each
' loading and saving method wraps failures with LANVOVEXError, tagged with its own name and
' g_modName.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class bTrnCashDetails
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnCashDetails"

    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' Typed Object so it can hold the DBNull that FillProperties stores when the TrnDate column is
    ''' NULL; FillRs writes it to the row unchanged.
    ''' </summary>
    Private mvarTrnDate As Object 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarCashierNumber As Short 'local copy
    Private mvarCashierID As Short 'local copy
    Private mvarTokenID As String 'local copy
    Private mvarC1000 As Integer 'local copy
    Private mvarC500 As Integer 'local copy
    Private mvarC100 As Integer 'local copy
    Private mvarC50 As Integer 'local copy
    Private mvarC20 As Integer 'local copy
    Private mvarC10 As Integer 'local copy
    Private mvarC5 As Integer 'local copy
    Private mvarC2 As Integer 'local copy
    Private mvarC1 As Integer 'local copy
    Private mvarCoins As Integer 'local copy
    Private mvarOptionID As Short
    ''' <summary>
    ''' Table last returned by the data layer. Row 0 is the record the properties mirror, and it
    ''' stays set between a load and a later save.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row being written. InsertUpdateRecord points it at the new row, and FillRs then resets it to
    ''' row 0, which is that same row after the InsertAt.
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


    Public Property CashierNumber() As Short
        Get
            CashierNumber = mvarCashierNumber
        End Get
        Set(ByVal Value As Short)
            mvarCashierNumber = Value
        End Set
    End Property


    Public Property CashierID() As Short
        Get
            CashierID = mvarCashierID
        End Get
        Set(ByVal Value As Short)
            mvarCashierID = Value
        End Set
    End Property


    Public Property TokenID() As String
        Get
            TokenID = mvarTokenID
        End Get
        Set(ByVal Value As String)
            mvarTokenID = Value
        End Set
    End Property


    Public Property C1000() As Integer
        Get
            C1000 = mvarC1000
        End Get
        Set(ByVal Value As Integer)
            mvarC1000 = Value
        End Set
    End Property


    Public Property C500() As Integer
        Get
            C500 = mvarC500
        End Get
        Set(ByVal Value As Integer)
            mvarC500 = Value
        End Set
    End Property


    Public Property C100() As Integer
        Get
            C100 = mvarC100
        End Get
        Set(ByVal Value As Integer)
            mvarC100 = Value
        End Set
    End Property


    Public Property C50() As Integer
        Get
            C50 = mvarC50
        End Get
        Set(ByVal Value As Integer)
            mvarC50 = Value
        End Set
    End Property


    Public Property C20() As Integer
        Get
            C20 = mvarC20
        End Get
        Set(ByVal Value As Integer)
            mvarC20 = Value
        End Set
    End Property


    Public Property C10() As Integer
        Get
            C10 = mvarC10
        End Get
        Set(ByVal Value As Integer)
            mvarC10 = Value
        End Set
    End Property


    Public Property C5() As Integer
        Get
            C5 = mvarC5
        End Get
        Set(ByVal Value As Integer)
            mvarC5 = Value
        End Set
    End Property


    Public Property C2() As Integer
        Get
            C2 = mvarC2
        End Get
        Set(ByVal Value As Integer)
            mvarC2 = Value
        End Set
    End Property


    Public Property C1() As Integer
        Get
            C1 = mvarC1
        End Get
        Set(ByVal Value As Integer)
            mvarC1 = Value
        End Set
    End Property


    Public Property Coins() As Integer
        Get
            Coins = mvarCoins
        End Get
        Set(ByVal Value As Integer)
            mvarCoins = Value
        End Set
    End Property

    Public Property OptionId() As Short
        Get
            OptionId = mvarOptionID
        End Get
        Set(ByVal Value As Short)
            mvarOptionID = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so the table must hold at least one row; both
    ''' callers check the count first. Each NULL column becomes 0, or an empty string for TokenID,
    ''' and TrnDate keeps DBNull. IIf evaluates both branches, which does no harm here because
    ''' reading a NULL cell does not throw; only the chosen value reaches CType.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Auto_Renamed = CType(IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto")), Integer)
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")), DBNull.Value, rsMain.Rows(0)("TrnDate"))
            BranchCode = CType(IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode")), Integer)
            Acno = CType(IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno")), Double)
            CashierNumber = CType(IIf(IsDBNull(rsMain.Rows(0)("CashierNumber")), 0, rsMain.Rows(0)("CashierNumber")), Short)
            CashierID = CType(IIf(IsDBNull(rsMain.Rows(0)("CashierID")), 0, rsMain.Rows(0)("CashierID")), Short)
            TokenID = CType(IIf(IsDBNull(rsMain.Rows(0)("TokenID")), "", rsMain.Rows(0)("TokenID")), String)
            C1000 = CType(IIf(IsDBNull(rsMain.Rows(0)("C1000")), 0, rsMain.Rows(0)("C1000")), Integer)
            C500 = CType(IIf(IsDBNull(rsMain.Rows(0)("C500")), 0, rsMain.Rows(0)("C500")), Integer)
            C100 = CType(IIf(IsDBNull(rsMain.Rows(0)("C100")), 0, rsMain.Rows(0)("C100")), Integer)
            C50 = CType(IIf(IsDBNull(rsMain.Rows(0)("C50")), 0, rsMain.Rows(0)("C50")), Integer)
            C20 = CType(IIf(IsDBNull(rsMain.Rows(0)("C20")), 0, rsMain.Rows(0)("C20")), Integer)
            C10 = CType(IIf(IsDBNull(rsMain.Rows(0)("C10")), 0, rsMain.Rows(0)("C10")), Integer)
            C5 = CType(IIf(IsDBNull(rsMain.Rows(0)("C5")), 0, rsMain.Rows(0)("C5")), Integer)
            C2 = CType(IIf(IsDBNull(rsMain.Rows(0)("C2")), 0, rsMain.Rows(0)("C2")), Integer)
            C1 = CType(IIf(IsDBNull(rsMain.Rows(0)("C1")), 0, rsMain.Rows(0)("C1")), Integer)
            Coins = CType(IIf(IsDBNull(rsMain.Rows(0)("Coins")), 0, rsMain.Rows(0)("Coins")), Integer)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: every 0 or empty string is written as NULL, so zero and NULL come
    ''' back as the same property value. For example, C500 = 0 is stored as NULL and read back as 0,
    ''' while C500 = 3 is stored as 3. Auto is treated the same way, so a record with Auto 0 is
    ''' saved with a NULL Auto.
    ''' </summary>
    Private Sub FillRs()
        Try

            dr = rsMain.Rows(0)
            dr("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
            dr("TrnDate") = TrnDate
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("CashierNumber") = IIf(CashierNumber = 0, DBNull.Value, CashierNumber)
            dr("CashierID") = IIf(CashierID = 0, DBNull.Value, CashierID)
            dr("TokenID") = IIf(TokenID = "", DBNull.Value, TokenID)
            dr("C1000") = IIf(C1000 = 0, DBNull.Value, C1000)
            dr("C500") = IIf(C500 = 0, DBNull.Value, C500)
            dr("C100") = IIf(C100 = 0, DBNull.Value, C100)
            dr("C50") = IIf(C50 = 0, DBNull.Value, C50)
            dr("C20") = IIf(C20 = 0, DBNull.Value, C20)
            dr("C10") = IIf(C10 = 0, DBNull.Value, C10)
            dr("C5") = IIf(C5 = 0, DBNull.Value, C5)
            dr("C2") = IIf(C2 = 0, DBNull.Value, C2)
            dr("C1") = IIf(C1 = 0, DBNull.Value, C1)
            dr("Coins") = IIf(Coins = 0, DBNull.Value, Coins)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for the branch, date and auto number and fills the properties from its
    ''' first row. When no row comes back it returns False and leaves the properties untouched,
    ''' though rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TDate As Date, ByVal AutoID As Integer) As Boolean
        Dim oData As CBSData.dTrnCashDetails
        Try
            oData = New CBSData.dTrnCashDetails
            rsMain = oData.GetRecord(BranchID, TDate, AutoID, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else : GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            oData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through the data layer and returns its result; UpdateMode is ByRef but
    ''' is not changed here. In update mode with rsMain already set, the properties overwrite row 0
    ''' of the last loaded table, whichever record that was.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim oData As CBSData.dTrnCashDetails
        Try
            oData = New CBSData.dTrnCashDetails
            ' Or evaluates both sides, which does no harm here because the enum test does not
            ' touch rsMain. In add mode, or when nothing has been loaded, the table is fetched
            ' again for the current key so the new row gets its columns. The row count of the
            ' refetched table is not checked.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' CDate needs TrnDate to hold a date value at this point.
                rsMain = oData.GetRecord(BranchCode, CDate(TrnDate), Auto_Renamed, "")

                dr = rsMain.NewRow
                ' The new row goes in at index 0 so that FillRs, which always writes row 0, fills
                ' it rather than any row the refetch returned.
                rsMain.Rows.InsertAt(dr, 0)
            End If
            FillRs()
            InsertUpdateRecord = oData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            oData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the same-day record for a token within a branch, passing vTrnDate to the data layer as
    ''' given. On success the first row fills the properties; otherwise the properties keep their
    ''' previous values.
    ''' </summary>
    Public Function GetRecordByTokenId(ByVal sTokenId As String, ByVal iBranchId As Integer, ByVal vTrnDate As Object) As Boolean

        Dim oData As CBSData.dTrnCashDetails
        Try
            oData = New CBSData.dTrnCashDetails
            Dim ReturnValue As Boolean = False

            ' Get same day record
            rsMain = oData.GetRecordByTokenId(sTokenId, iBranchId, vTrnDate)

            ' check if the record is available
            If rsMain.Rows.Count > 0 Then
                ReturnValue = True
                FillProperties()
            End If

            Return ReturnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTokenId", g_modName)
        Finally
            oData = Nothing
        End Try

    End Function

End Class
